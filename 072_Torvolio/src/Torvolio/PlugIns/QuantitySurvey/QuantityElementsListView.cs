/*
 * Lists the element types from `QuantitySurvey.GetElementList` as a single-column list with
 * checkboxes, all checked at start. Each item's Tag holds its `IQuantityNode`. Checking or
 * unchecking an item adds that node to, or removes it from, `QuantitySurvey.elementListCopy`,
 * which `ProjectTreeView` consults when building its tree. The shared `dataLoaded` flag is raised
 * while the constructor fills the list, so any `ItemChecked` events from adding pre-checked items
 * leave the copy untouched.
 */
using System;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using System.Linq;
using System.ComponentModel;
using Application = Torvolio.CyCore.Application;
namespace Torvolio.PlugIns.QuantitySurvey
{
  public class QuantityElementsListView : ListView
  {
    private IContainer components;
    private ColumnHeader columnHeader1;
    public QuantityElementsListView()
    {
      QuantitySurvey.dataLoaded = true;
      InitializeComponent();
      var ElementList = QuantitySurvey.GetElementList();
      columnHeader1.Width = Width;
      foreach(var item in ElementList)
      {
        ListViewItem Item = new(Application.GetRegisteredBaseObjectName(item.Type));
        // When a type has no registered name, buildings, stories and rooms fall back to resource
        // strings. Stories and rooms use the plural form.
        if(string.IsNullOrEmpty(Item.Text))
        {
          if(item.Type.Name == "BBuilding")
            Item.Text = Torvolio.CaltaRa.ResourceHelper.GetString("strBuildingSingular");
          else if(item.Type.Name == "BStory")
            Item.Text = Torvolio.CaltaRa.ResourceHelper.GetString("strStoryPlural");
          else if(item.Type.Name == "BRoom")
            Item.Text = Torvolio.CaltaRa.ResourceHelper.GetString("strRoomPlural");
        }
        Item.Tag = item;
        Item.Checked = true;
        _ = Items.Add(Item);
        // The view is switched to `List` after items are added, replacing the `Details` view set
        // in `InitializeComponent`. With an empty element list it stays `Details`.
        View = View.List;
      }
      QuantitySurvey.dataLoaded = false;
    }
    /// <summary>
    /// Keeps the single column as wide as the control.
    /// </summary>
    private void HandleSizeChanged(object sender, EventArgs e) => columnHeader1.Width = Width;
    private void HandleItemChecked(object sender, ItemCheckedEventArgs e)
    {
      // Events raised while the constructor is loading are ignored.
      if(QuantitySurvey.dataLoaded) return;
      if(!e.Item.Checked)
      {
        _ = QuantitySurvey.elementListCopy.Remove((IQuantityNode)e.Item.Tag);
        return;
      }
      var tag2 = (IQuantityNode)e.Item.Tag;
      // The `Contains` check keeps repeated check events from adding the same node twice.
      if(!QuantitySurvey.elementListCopy.Contains(tag2))
        QuantitySurvey.elementListCopy.Add(tag2);
    }
    protected override void Dispose(bool disposing)
    {
      if(disposing && components != null)
        components.Dispose();
      base.Dispose(disposing);
    }
    private void InitializeComponent()
    {
      columnHeader1 = new ColumnHeader();
      SuspendLayout();
      CheckBoxes = true;
      Columns.AddRange(new ColumnHeader[]{
        columnHeader1});
      FullRowSelect = true;
      GridLines = true;
      HeaderStyle = ColumnHeaderStyle.None;
      View = View.Details;
      ItemChecked += new ItemCheckedEventHandler(HandleItemChecked);
      SizeChanged += new EventHandler(HandleSizeChanged);
      ResumeLayout(false);
    }
  }
}
