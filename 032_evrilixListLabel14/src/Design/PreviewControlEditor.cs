/*
 * Lets the property grid pick a preview control from the components on the designed form. A
 * drop-down list shows '(none)' and each matching component, and a click on the list closes it.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace evrilix.ListLabel14.Design
{
  /// <summary>
  /// Property editor that offers the preview controls of the designed form in a drop-down list.
  /// </summary>
  public class PreviewControlEditor : UITypeEditor
  {
    public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
    {
      return UITypeEditorEditStyle.DropDown;
    }

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      IWindowsFormsEditorService service = provider == null ? null : (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
      // Without the editor service or a container nothing can be listed, so the value stays.
      if (service == null || context == null || context.Container == null)
        return value;

      ListBox list = new ListBox();
      list.Items.Add("(none)");
      foreach (IComponent component in context.Container.Components)
      {
        if (component is ListLabelPreviewControl || component is PrintPreviewControl)
          list.Items.Add(component);
      }
      list.DisplayMember = "Name";
      list.Click += delegate { service.CloseDropDown(); };
      // Blocks until the drop-down closes.
      service.DropDownControl(list);
      // Index 0 is the '(none)' entry, which clears the property; when nothing is picked, the old
      // value is kept.
      if (list.SelectedIndex == 0)
        return null;
      if (list.SelectedItem != null)
        return list.SelectedItem;
      return value;
    }
  }
}
