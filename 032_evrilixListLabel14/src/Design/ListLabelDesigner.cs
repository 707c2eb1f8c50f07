/*
 * Adds design-time support for the ListLabel component: a designer that attaches a smart-tag
 * action list and, in design mode, may show an info dialog depending on a per-user registry value,
 * plus a drop-down editor for choosing a data member. The action list exposes wrapper properties
 * that read straight from the component and write through its PropertyDescriptor, so smart-tag
 * edits reach the component the same way as property-grid edits. DataMemberEditor reads the tables
 * of a DataSet found either on the component or on the action list, offers their names plus a
 * final "(none)" entry, and maps the choice back to a string.
 */
using System;
using System.Collections;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing.Design;
using System.Threading;
using System.Data;

using Microsoft.Win32;


namespace evrilix.ListLabel14.Design
{
  #region ListLabelDesigner classes

  /// <summary>
  /// Basic designer action list for the ListLabel control
  /// </summary>
  class ListLabelChooseDataSourceActionList : DesignerActionList
  {
    /// <summary>
    /// The component this list edits; it is assigned with as, so it is null when the component
    /// passed in is not a ListLabel.
    /// </summary>
    ListLabel listlabelInstance;

    /// <summary>
    /// Basic constructor for the action list
    /// </summary>
    /// <param name="component">ListLabel component</param>
    public ListLabelChooseDataSourceActionList( IComponent component) : base(component)
    {
      this.listlabelInstance = component as ListLabel;
      // Keeps the smart-tag panel from opening by itself when the component is added; it opens
      // only when the user asks for it.
      this.AutoShow = false;
    }

    #region Constructors and overridden items
    /// <summary>
    /// Virtual method call for creating the actual action items
    /// </summary>
    /// <returns>An action items collection object</returns>

    public override DesignerActionItemCollection GetSortedActionItems()
    {
      // Each property item names a member of this class by its exact name, which the designer
      // resolves by reflection, so renaming a Set... property without changing its string here
      // breaks that entry. Items fall into the "Data" and "Options" categories, and only "Data"
      // gets a header.
      DesignerActionItemCollection items = new DesignerActionItemCollection();
      items.Add(new DesignerActionHeaderItem("Select databinding properties", "Data"));
      items.Add(new DesignerActionPropertyItem("SetDataSource", "DataSource:", "Data"));
      items.Add(new DesignerActionPropertyItem("SetDataMember", "DataMember:", "Data"));
      items.Add(new DesignerActionPropertyItem("SetAutoProjectType", "Project Type:", "Options"));
      items.Add(new DesignerActionPropertyItem("SetAutoDesignerFile", "Project File:", "Options"));
      items.Add(new DesignerActionPropertyItem("SetAutoDestination", "Destination:", "Options"));
      items.Add(new DesignerActionPropertyItem("SetAutoMasterMode", "Add master data as variables", "Options"));
      items.Add(new DesignerActionPropertyItem("SetAutoShowSelectFile", "Show file select dialog", "Options"));
      items.Add(new DesignerActionPropertyItem("SetAutoShowPrintOptions", "Show print options dialog", "Options"));
      items.Add(new DesignerActionPropertyItem("SetAutoDesignerPreview", "Support designer preview", "Options"));
      return (items);
    }

    /// <summary>
    /// Looks up a public property of the component through TypeDescriptor and throws
    /// ArgumentException naming the property when none matches, so a mistyped name in a setter
    /// fails loudly instead of doing nothing.
    /// </summary>
    private PropertyDescriptor GetPropertyByName(string propName)
    {
        PropertyDescriptor prop =
            TypeDescriptor.GetProperties(listlabelInstance)[propName];
        if (prop == null)
            throw new ArgumentException("Matching ListLabel property not found!",
                 propName);

        return (prop);
    }

    [AttributeProvider(typeof(IListSource))]
    public object SetDataSource
    {
      get
      {
        return (listlabelInstance.DataSource);
      }
      set
      {
        // Writing through the PropertyDescriptor instead of assigning listlabelInstance.DataSource
        // lets the design environment see the change as it sees property-grid edits; every setter
        // below follows this pattern, while the getters read the component directly.
        GetPropertyByName("DataSource").SetValue(listlabelInstance, value);
      }
    }

    /// <summary>
    /// DataMemberEditor falls back to reading SetDataSource of this action list when its context
    /// instance is not the ListLabel itself.
    /// </summary>
    [AttributeProvider(typeof(string))]
    [Editor(typeof(DataMemberEditor), typeof(UITypeEditor))]
    public string SetDataMember
    {
      get
      {
        return (listlabelInstance.DataMember);
      }
      set
      {
        GetPropertyByName("DataMember").SetValue(listlabelInstance, value);
      }
    }

    [AttributeProvider(typeof(evrilix.ListLabel14.LlProject))]
    public LlProject SetAutoProjectType
    {
      get
      {
        return (listlabelInstance.AutoProjectType);
      }
      set
      {
        GetPropertyByName("AutoProjectType").SetValue(listlabelInstance, value);
      }
    }

    [AttributeProvider(typeof(evrilix.ListLabel14.LlPrintMode))]
    public LlPrintMode SetAutoDestination
    {
      get
      {
        return (listlabelInstance.AutoDestination);
      }
      set
      {
        GetPropertyByName("AutoDestination").SetValue(listlabelInstance, value);
      }
    }
    [AttributeProvider(typeof(string))]
    [Editor(typeof(DesignerFileEditor), typeof(UITypeEditor))]
    public string SetAutoDesignerFile
    {
      get
      {
        return (listlabelInstance.AutoDesignerFile);
      }
      set
      {
        GetPropertyByName("AutoDesignerFile").SetValue(listlabelInstance, value);
      }
    }

    [AttributeProvider(typeof(bool))]
    public bool SetAutoMasterMode
    {
      get
      {
        // Shows as checked only for AsVariables; any other enum value appears unchecked.
        return (listlabelInstance.AutoMasterMode == LlAutoMasterMode.AsVariables);
      }
      set
      {
        // true writes AsVariables and false writes ParentRecordset, so unchecking and rechecking a
        // component that held some third value leaves AsVariables rather than the starting value.
        GetPropertyByName("AutoMasterMode").SetValue(listlabelInstance, value ? LlAutoMasterMode.AsVariables : LlAutoMasterMode.ParentRecordset);
      }
    }

    [AttributeProvider(typeof(bool))]
    public bool SetAutoShowSelectFile
    {
      get
      {
        return (listlabelInstance.AutoShowSelectFile);
      }
      set
      {
        GetPropertyByName("AutoShowSelectFile").SetValue(listlabelInstance, value);
      }
    }

    [AttributeProvider(typeof(bool))]
    public bool SetAutoShowPrintOptions
    {
        get
        {
            return (listlabelInstance.AutoShowPrintOptions);
        }
        set
        {
            GetPropertyByName("AutoShowPrintOptions").SetValue(listlabelInstance, value);
        }
    }

    [AttributeProvider(typeof(bool))]
    public bool SetAutoDesignerPreview
    {
        get
        {
            return (listlabelInstance.AutoDesignerPreview);
        }
        set
        {
            GetPropertyByName("AutoDesignerPreview").SetValue(listlabelInstance, value);
        }
    }
    #endregion
  }

  /// <summary>
  /// Basic designer class for the ListLabel control
  /// </summary>
  class ListLabelDesigner : System.ComponentModel.Design.ComponentDesigner
  {
    protected override void PostFilterEvents(IDictionary events)
    {
      base.PostFilterEvents(events);
    }

    /// <summary>
    /// The action list is registered before the design-mode check, so the smart tag exists whether
    /// or not the dialog is shown; base.Initialize runs last.
    /// </summary>
    public override void Initialize(IComponent component)
    {
      this.ActionLists.Add(new ListLabelChooseDataSourceActionList(component));

      if (component.Site.DesignMode)
      {
        // CreateSubKey opens the per-user key, creating it when absent; a missing value defaults
        // to 1, which Convert.ToBoolean reads as true, so the dialog appears until a 0 is stored
        // there.
        RegistryKey Key = Registry.CurrentUser.CreateSubKey(@"Software\evrilix\List & Label\.NET Component");
        if (Convert.ToBoolean(Key.GetValue("ListLabelShowInfoDialog", 1)))
        {
          // The dialog runs modally on its own thread, so Initialize returns without waiting for
          // the user to close it.
          Thread UIStarter = new Thread(new ThreadStart(ShowInfoDialog));
          UIStarter.Start();
        }
        Key.Close();
      }

      base.Initialize(component);
    }

    private void ShowInfoDialog()
    {
      UIDesignerHelpForm frmInfo = new UIDesignerHelpForm();

      frmInfo.ShowDialog();
    }
  }

  class DataMemberEditor : UITypeEditor
   {
     /// <summary>
     /// Set in EditValue and read by list_Click, which needs it to close the drop-down.
     /// </summary>
     private IWindowsFormsEditorService service;
     /// <summary>
     /// Drop-down style makes the property grid show an arrow button that opens EditValue.
     /// </summary>
     public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
     {
       return UITypeEditorEditStyle.DropDown;
     }

     /// <summary>
     /// Builds a ListBox of the DataSet's table names followed by "(none)", which is always the
     /// last entry, shows it as a drop-down and turns the choice into the new DataMember value.
     /// </summary>
     public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
     {
       ListBox list = new ListBox();
       list.Click += new EventHandler(list_Click);

       DataSet ds = null;
       if (context != null)
       {
         ListLabel lLabel = (context.Instance as ListLabel);
         if (lLabel != null)
         {
           ds = lLabel.DataSource as DataSet;
         }
         else
         {
           ds = (context.Instance as ListLabelChooseDataSourceActionList).SetDataSource as DataSet;
         }

         if (ds != null)
         {
           foreach (DataTable item in ds.Tables)
           {
             list.Items.Add(item.TableName);
           }
         }
       }
       list.Items.Add("(none)");


       this.service = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));

       // DropDownControl blocks until the drop-down closes, either through list_Click after a
       // click in the list or when the user dismisses it; the handler is then detached.
       service.DropDownControl(list);
       list.Click -= list_Click;
       // With tables "Orders" and "Items" the list holds Orders, Items, (none): index 0 returns
       // "Orders", index 2 returns an empty string, and closing with nothing selected (index -1)
       // returns the old value unchanged.
       if (list.SelectedIndex != (list.Items.Count - 1) && list.SelectedItem != null)
         return list.SelectedItem;
       else
         if (list.SelectedIndex == (list.Items.Count - 1))
           return string.Empty;
         else
           return value;
     }

     protected void list_Click(object sender, EventArgs e)
     {
       this.service.CloseDropDown();
     }
   }
  #endregion
}
