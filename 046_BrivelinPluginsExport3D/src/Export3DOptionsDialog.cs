/*
 * Shows and edits an Export3DOptions object. It copies the object's name and five flags into a
 * text box and five check boxes, and copies them back when asked. UpdateDialogData handles both
 * directions and then calls UpdateControls, which enables the selection box from the options and
 * the lights box from the internals box. Every control change goes through OnControlChanged to the
 * base dialog's change notifications.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

namespace Brivelin.Plugins.Export3D
{
  /// <summary>
  /// Dialog of <see cref="Export3DOptions"/>: the name of the exported object and the five export
  /// choices.
  /// </summary>
  public class Export3DOptionsDialog : CyDialog
  {
    private GroupBox grpOptions;
    private Label lblName;
    private TextBox txtName;
    private CheckBox chkSelected;
    private CheckBox chkInternals;
    private CheckBox chkLights;
    private CheckBox chkCombineMaterials;
    private CheckBox chkCombineObjects;

    public Export3DOptionsDialog() : base(DialogCreateFlags.DefaultButton)
    {
      InitializeComponent();
      initiallyFocusedControl = txtName;
    }

    /// <summary>
    /// false fills the controls from the data, true reads them back into it.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      Export3DOptions options = Data as Export3DOptions;
      // The flag makes any call that arrives while a copy is running, such as one from the change
      // events the copy itself fires, return NoOperation. Data that is not Export3DOptions,
      // including null, also returns NoOperation.
      if (updatingDialogData || options == null)
        return UpdateDialogDataResult.NoOperation;

      updatingDialogData = true;
      UpdateDialogDataResult result;
      if (updateDialogData)
      {
        options.LogicalName = txtName.Text;
        options.ExportSelected = chkSelected.Checked;
        options.ExportInternals = chkInternals.Checked;
        options.ExportLights = chkLights.Checked;
        options.CombineMaterials = chkCombineMaterials.Checked;
        options.CombineObjects = chkCombineObjects.Checked;
        result = UpdateDialogDataResult.DataValidated;
      }
      else
      {
        txtName.Text = options.LogicalName;
        chkSelected.Checked = options.ExportSelected;
        chkInternals.Checked = options.ExportInternals;
        chkLights.Checked = options.ExportLights;
        chkCombineMaterials.Checked = options.CombineMaterials;
        chkCombineObjects.Checked = options.CombineObjects;
        result = UpdateDialogDataResult.DialogUpdated;
      }
      // Runs in both directions, so the lights box follows the internals box as it was just set or
      // read. Disabling the lights box leaves its check mark, and that mark is still read back
      // into ExportLights.
      UpdateControls(options);
      updatingDialogData = false;
      return result;
    }

    /// <summary>
    /// Only the selection of a 3D view can be exported alone, and lights are internal objects, so
    /// they can only be chosen together with the internal objects.
    /// </summary>
    private void UpdateControls(Export3DOptions options)
    {
      chkSelected.Enabled = options.For3DView && options.HasSelection;
      chkLights.Enabled = chkInternals.Checked;
    }

    /// <summary>
    /// Each edit raises the base dialog's changing notification first and its may-have-changed
    /// notification second.
    /// </summary>
    private void OnControlChanged(object sender, EventArgs e)
    {
      OnDialogChanging(sender, e);
      OnDialogMayChanged(sender, e);
    }

    private void InitializeComponent()
    {
      grpOptions = new GroupBox();
      lblName = new Label();
      txtName = new TextBox();
      chkSelected = new CheckBox();
      chkInternals = new CheckBox();
      chkLights = new CheckBox();
      chkCombineMaterials = new CheckBox();
      chkCombineObjects = new CheckBox();
      grpOptions.SuspendLayout();
      SuspendLayout();

      lblName.Text = ResourceHelper.GetString("strObjectName");
      lblName.Location = new Point(8, 12);
      lblName.Size = new Size(100, 20);
      txtName.Location = new Point(112, 8);
      txtName.Size = new Size(180, 20);
      txtName.TextChanged += OnControlChanged;

      grpOptions.Text = ResourceHelper.GetString("strOptions");
      grpOptions.Location = new Point(8, 40);
      grpOptions.Size = new Size(284, 150);
      CheckBox[] boxes = { chkSelected, chkInternals, chkLights, chkCombineMaterials, chkCombineObjects };
      string[] texts = { "strExportSelected", "strExportInternals", "strExportLights", "strCombineMaterials", "strCombineObjects" };
      for (int i = 0; i < boxes.Length; i++)
      {
        boxes[i].Text = ResourceHelper.GetString(texts[i]);
        boxes[i].Location = new Point(i == 2 ? 28 : 12, 20 + i * 25);
        boxes[i].Size = new Size(i == 2 ? 248 : 264, 20);
        boxes[i].CheckedChanged += OnControlChanged;
        grpOptions.Controls.Add(boxes[i]);
      }

      Controls.Add(lblName);
      Controls.Add(txtName);
      Controls.Add(grpOptions);
      Name = "Export3DOptionsDialog";
      grpOptions.ResumeLayout(false);
      ResumeLayout(false);
    }
  }
}
