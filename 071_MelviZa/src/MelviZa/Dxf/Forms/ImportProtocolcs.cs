/*
 * Windows Forms window whose docked list box shows import results: WriteStatistics clears the
 * list, then writes header lines and one formatted line per protocol entry, or a single message
 * when there is nothing to show.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;


using
devDept.Eyeshot;
using devDept.Eyeshot.Control;
using devDept.Geometry;
using devDept.Eyeshot.Entities;

using MelviZa.Core;
using MelviZa.Dxf.Translators;

namespace MelviZa.Dxf.Forms
{
  public class ImportProtocolcs : Form {

    private IContainer components;
    private ListBox lB;

    public ImportProtocolcs()
    {
      InitializeComponent();

    }

    internal void WriteStatistics(DxfImportProtocol protocol)
    {
      lB.Items.Clear();
      // A null protocol and an empty one both get the same single line, so callers need not check
      // first.
      if (protocol == null || protocol.Items.Count < 1)
      {
        var item = lB.Items.Add(StringTable.Get(9773));
        return;
      }
      lB.Items.Add("");

      lB.Items.Add(StringTable.Get(9832));
      lB.Items.Add(StringTable.Get(9901));
      var item2 = lB.Items.Add("");
      foreach (var entry in protocol.Items) {
        string typeName = entry.Key.ToString();
        // Keeps only the text after the last dot, e.g. "A.B.Line" becomes "Line"; no dot, or a dot
        // at position 0, keeps the whole name.
        int dot = typeName.LastIndexOf('.');
        if (dot > 0)
          typeName = typeName.Remove(0, dot + 1);
        string line = string.Format(StringTable.Get(9982), typeName, entry.Value);
        lB.Items.Add(line);
      }
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        if (components != null)
          components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      lB = new ListBox();
      this.SuspendLayout();
      lB.Dock = DockStyle.Fill;
      lB.FormattingEnabled = true;
      lB.ItemHeight = 20;
      lB.Location = new Point(0, 0);
      lB.Name = StringTable.Get(10037);
      lB.Size = new Size(1040, 820);
      lB.TabIndex = 0;
      this.AutoScaleDimensions = new SizeF(9f, 20f);
      this.AutoScaleMode = AutoScaleMode.Font;
      this.ClientSize = new Size(867, 683);
      this.Controls.Add(lB);
      this.Name = StringTable.Get(10054);
      this.ShowIcon = false;
      this.Text = StringTable.Get(10087);
      this.ResumeLayout(false);
    }
  }
}
