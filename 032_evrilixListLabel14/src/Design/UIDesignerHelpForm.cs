using System;
using System.Drawing;
using System.Windows.Forms;

namespace evrilix.ListLabel14.Design
{
  /// <summary>
  /// Info dialog of the component's smart tag: how the component is bound to data and how
  /// the designer and printing are started.
  /// </summary>
  public class UIDesignerHelpForm : Form
  {
    public UIDesignerHelpForm()
    {
      Text = "List & Label";
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MaximizeBox = false;
      MinimizeBox = false;
      StartPosition = FormStartPosition.CenterParent;
      ClientSize = new Size(420, 160);

      Label info = new Label();
      info.Dock = DockStyle.Fill;
      info.Padding = new Padding(10);
      info.Text = "Set DataSource and DataMember to bind the component to your data, choose the project with AutoDesignerFile "
        + "and the output with AutoDestination. Call Design() to edit the project and Print() to print it.";
      Controls.Add(info);

      Button ok = new Button();
      ok.Text = "OK";
      ok.DialogResult = DialogResult.OK;
      ok.Dock = DockStyle.Bottom;
      Controls.Add(ok);
      AcceptButton = ok;
    }
  }
}
