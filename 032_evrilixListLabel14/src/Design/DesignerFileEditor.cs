using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace evrilix.ListLabel14.Design
{
  /// <summary>
  /// Property editor that picks a project file with an open file dialog. The value is kept
  /// when the dialog is cancelled.
  /// </summary>
  public class DesignerFileEditor : UITypeEditor
  {
    /// <summary>
    /// Filter of the file dialog; the preview editor offers preview files instead.
    /// </summary>
    protected virtual string Filter
    {
      get { return "Projects (*.lst;*.lbl;*.crd)|*.lst;*.lbl;*.crd|All files (*.*)|*.*"; }
    }

    public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
    {
      return UITypeEditorEditStyle.Modal;
    }

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      using (OpenFileDialog dialog = new OpenFileDialog())
      {
        dialog.Filter = Filter;
        dialog.CheckFileExists = false;
        if (value is string && ((string)value).Length > 0)
          dialog.FileName = (string)value;
        if (dialog.ShowDialog() == DialogResult.OK)
          return dialog.FileName;
      }
      return value;
    }
  }
}
