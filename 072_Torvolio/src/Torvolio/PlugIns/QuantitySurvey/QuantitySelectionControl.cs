/*
 * Shows the project's quantity tree beside a two-column list of the quantities of the selected
 * node, and keeps the tree in step with selection in the drawing. A drawing selection runs
 * OnSelectedObjectsChanging, which widens the selection so a room, its floor and its text are
 * picked together and then selects the room's tree node. That fires OnQuantityTreeAfterSelect,
 * which fills the list and, only for mouse or keyboard selections, selects the matching object in
 * the document. Toolbar toggles switch the tree between tree and list display, and the details
 * button gathers quantities for the whole project into a modal DetailsForm. Two further buttons,
 * enabled only in top views, run AECManager.OnAutoPosTextClick and toggle whether
 * BChildTextPosition objects are shown.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Text;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;

using Infragistics.Win.Misc;

using QuantitySurveyTreeViews;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.QuantitySurvey
{
  public class QuantitySelectionControl : UserControl
  {
    /// <summary>
    /// Shared accumulator for CreateElementInfo: OnQuantityTreeAfterSelect adds to it, and
    /// OnBtnDetailsClick clears it, fills it for the whole project and clears it again after the
    /// dialog closes; DetailsInformationList returns this same instance.
    /// </summary>
    private readonly List<AnyBaseInformation> detailsInfoList = new List<AnyBaseInformation>();

    /// <summary>
    /// Values double as toolbar button indices and image indices, so their order must match the
    /// buttons added in InitializeComponent (tree, then list) and the images ProjTree2.png at 0 and
    /// Liste2.png at 1.
    /// </summary>
    private enum ToolButton
    {
      Tree,
      List
    }

    /// <summary>
    /// Document in which tree selections are looked up by guid; the property setter replaces it and
    /// rebuilds the tree.
    /// </summary>
    private Document document;

    /// <summary>
    ///   Required designer variable.
    /// </summary>
    private IContainer components;

    private UltraPopupControlContainer ultraPopupControlContainer1;
    private UltraDropDownButton dropDownElements;
    private Panel panel1;
    private ToolBar toolBar;
    private ToolBarButton toolBtnTree;
    private ToolBarButton toolBtnList;
    private ImageList imageListToolbar;
    private Button btnDetails;
    private SplitContainer splitContainer1;
    private ProjectTreeView quantitiesTree;
    internal ListView detailsList;
    private ColumnHeader clmHeader1;
    private ColumnHeader clmHeader2;
    private Button btnPosTexts;
    private Button btnPosTextVisibility;

    public QuantitySelectionControl()
    {
      InitializeComponent();

      // These handlers are added here and removed in Dispose.
      Document.SelectedObjectsChanging += OnSelectedObjectsChanging;
      Application.DocManager.ActiveViewChanged += OnActiveViewChanged;

      // The element list is hosted as the drop-down's popup; closing the drop-down rebuilds the
      // tree through OnTypesFilterClosedUp.
      var quantityElementsListView = new QuantityElementsListView();
      quantityElementsListView.Select();

      dropDownElements.PopupItem = ultraPopupControlContainer1;
      ultraPopupControlContainer1.PopupControl = quantityElementsListView;
      ultraPopupControlContainer1.PopupControl.Width = 130;
      ultraPopupControlContainer1.PopupControl.Height = 200;
      quantityElementsListView.HideSelection = false;

      //set tool buttons properties
      toolBar.Buttons[(int)ToolButton.Tree].ImageIndex = (int)ToolButton.Tree;
      toolBtnTree.ImageIndex = (int)ToolButton.Tree;
      toolBtnTree.ToolTipText = ResourceHelper.GetString("strObjectTree");

      toolBtnList.ImageIndex = (int)ToolButton.List;
      toolBtnList.ToolTipText = ResourceHelper.GetString("strObjectList");

      // Column 1 holds the value and unit text.
      detailsList.Columns[1].AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent);

      document = new Document();
    }

    public Document Document
    {
      get { return document; }
      set
      {
        document = value;
        detailsList.Items.Clear();
        // Skipped while the toolbar has no buttons, since the mode is read from the list button: a
        // tree is built unless list mode is pushed.
        if (toolBar.Buttons.Count > 0)
        {
          quantitiesTree.RebuildProjectTree(toolBar.Buttons[(int)ToolButton.List].Pushed ? ProjectTreeView.DisplayOption.List : ProjectTreeView.DisplayOption.Tree);
        }
      }
    }

    public List<AnyBaseInformation> DetailsInformationList
    {
      get { return detailsInfoList; }
    }

    private void OnSelectedObjectsChanging(Document sender, SelectionList selections)
    {
      // Only the first selection decides the tree node, and the checks below compare exact types,
      // so subclasses of BRoom, BRoomText or BaseFloor take none of these branches.
      if (selections != null && selections.Count > 0)
      {
        var selectedObject = selections[0].SelectedObject;
        // A selected floor is looked up by its room's guid, so the room's node gets selected.
        var guid = selectedObject.GetType() == typeof(BaseFloor) ? ((BaseFloor)selectedObject).Room.ObjectGuid : selectedObject.ObjectGuid;

        //if selected object is BRoom and is not selected together with BRoomText then add BRoomText to the list of selected objects
        if (selectedObject.GetType() == typeof(BRoom))
        {
          var bRoom = selectedObject as BRoom;
          if (bRoom != null)
          {
            var bRoomChildText = bRoom.FindChildText();
            // When the floor, or an existing room text, is not yet selected, both are added to the
            // list being changed so room, floor and text are selected together.
            if (!bRoom.Floor.IsSelected || (bRoomChildText != null && !bRoomChildText.IsSelected))
            {
              // Set guid of BRoom
              guid = bRoom.ObjectGuid;

              // Add selected objects
              selections.Add(new Selection(bRoom.Floor));
              if (bRoomChildText != null)
              {
                selections.Add(new Selection(bRoomChildText));
              }
            }
          }
        }

        //if selected object is BRoomText and BRoomText is not selected together with BRoom then add BRoom to the list of selected objects
        if (selectedObject.GetType() == typeof(BRoomText))
        {
          var bRoomText = selectedObject as BRoomText;
          if (bRoomText != null && bRoomText.Parent is BRoom)
          {
            // The floor and room are added only when one of them is unselected and the floor is
            // not already in ToolSelect.FoundSelection.
            if (!((BRoom)bRoomText.Parent).Floor.IsSelected || !((BRoom)bRoomText.Parent).IsSelected)
            {
              if (!ToolSelect.FoundSelection.Contains(((BRoom)bRoomText.Parent).Floor))
              {
                // Set guid of BRoom
                guid = bRoomText.Parent.ObjectGuid;

                // Add selected objects
                selections.Add(new Selection(((BRoom)bRoomText.Parent).Floor));
                selections.Add(new Selection((BRoom)bRoomText.Parent));

                // Change index of the first found object to this new object instead of the text
                if (ToolSelect.Index == 0)
                {
                  // The index steps back one place and wraps from 0 to the last entry: with 4
                  // found objects, 0 becomes 3 and 2 becomes 1.
                  ToolSelect.Index = ToolSelect.FoundSelection.Count - 1;
                }
                else
                {
                  ToolSelect.Index -= 1;
                }
              }
            }
          }
        }

        //if selected object is BFloor and BRoomText is not selected together with BRoom then add BRoomText to the list of selected objects
        if (selectedObject.GetType() == typeof(BaseFloor))
        {
          var bFloor = selectedObject as BaseFloor;
          if (bFloor != null)
          {
            var bRoomText = bFloor.Room.FindChildText();
            if (bRoomText != null)
            {
              // The text and room are added when either is unselected; a floor whose room has no
              // text adds nothing.
              if (!bRoomText.IsSelected || !bFloor.Room.IsSelected)
              {
                // Set guid of BRoom
                guid = bFloor.Room.ObjectGuid;

                // Add selected objects
                selections.Add(new Selection(bRoomText));
                selections.Add(new Selection(bFloor.Room));
              }
            }
          }
        }

        // Find matches node names against the guid string at all levels; setting SelectedNode from
        // code raises AfterSelect with action Unknown.
        var node = quantitiesTree.Nodes.Find(guid.ToString(), true).FirstOrDefault();
        if (node != null)
        {
          quantitiesTree.SelectedNode = node;
        }
      }
    }

    private void OnQuantityTreeAfterSelect(object sender, TreeViewEventArgs e)
    {
      // Cleared first, so a node without a QuantityNodeTag or QuantityNode leaves the list empty.
      detailsList.Items.Clear();

      var nodeInfo = e.Node.Tag as QuantityNodeTag;
      if (nodeInfo == null)
      {
        return;
      }

      var quantityNode = nodeInfo.QualNode as QuantityNode;
      if (quantityNode == null)
      {
        return;
      }
      quantityNode.AddUnit = true;
      var desBaseObj = nodeInfo.BaseObj as BaseObject;

      // Clearing OutDataList before GetQuantities keeps only this node's rows; those rows, not
      // detailsInfoList, fill the list view.
      quantityNode.OutDataList.Clear();
      quantityNode.GetQuantities(desBaseObj);
      quantityNode.CreateElementInfo(detailsInfoList);

      foreach (ElementInfo elementInfo in quantityNode.OutDataList)
      {
        var listViewItem = new ListViewItem(elementInfo.Text);

        // The second column joins value and unit with a space, e.g. Content 12.5 and UnitType m²
        // give 12.5 m².
        listViewItem.SubItems.Add(
          new ListViewItem.ListViewSubItem(listViewItem, elementInfo.Content + " " + elementInfo.UnitType));

        detailsList.Items.Add(listViewItem);
      }
      detailsList.Columns[1].AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent);
      detailsList.Refresh();

      // Only mouse or keyboard selections reach the document, so a node selected by
      // OnSelectedObjectsChanging does not select its object again.
      if (e.Action == TreeViewAction.ByKeyboard || e.Action == TreeViewAction.ByMouse)
      {
        document.SelectObject((BaseObject)document.FindBaseObjectByGuid(nodeInfo.BaseObj.ObjectGuid), true);
      }
    }

    private void OnToolBarButtonClick(object sender, ToolBarButtonClickEventArgs e)
    {
      var value = toolBar.Buttons.IndexOf(e.Button);
      // Index 0 is the tree button and 1 the list button; the other toggle is unpushed so only one
      // mode shows as active, and the details rows are cleared because they belong to the old
      // tree.
      switch (value)
      {
        case 0: //tool tree
          toolBar.Buttons[(int)ToolButton.List].Pushed = false;
          detailsList.Items.Clear();
          quantitiesTree.RebuildProjectTree(ProjectTreeView.DisplayOption.Tree);
          break;
        case 1: //tool list
          toolBar.Buttons[(int)ToolButton.Tree].Pushed = false;
          detailsList.Items.Clear();
          quantitiesTree.RebuildProjectTree(ProjectTreeView.DisplayOption.List);
          break;
      }
    }

    private void OnTypesFilterClosedUp(object sender, EventArgs e)
    {
      quantitiesTree.RebuildProjectTree();
    }

    private void OnBtnDetailsClick(object sender, EventArgs e)
    {
      // A separate tree, never added to the control, is walked in the same building, story and
      // story-part order as QuantityBuilder, so the visible tree and its selection stay untouched.
      var projTree = new ProjectTreeView();
      projTree.RebuildProjectTree(ProjectTreeView.DisplayOption.Tree);
      // Cleared before and after, so the list holds the project data only while the modal dialog
      // is open.
      detailsInfoList.Clear();

      foreach (TreeNode treeNode1 in projTree.Nodes)
      {
        var nodeInfo1 = treeNode1.Tag as QuantityNodeTag;
        if (nodeInfo1 != null)
        {
          var quantityNode = nodeInfo1.QualNode as QuantityNode;

          if (quantityNode != null)
          {
            quantityNode.AddUnit = false;
            var desBaseObj2 = nodeInfo1.BaseObj as BaseObject;

            quantityNode.OutDataList.Clear();
            quantityNode.GetQuantities(desBaseObj2);
            quantityNode.CreateElementInfo(detailsInfoList);

            foreach (TreeNode treeNode in treeNode1.Nodes)
            {
              //building -> story
              var nodeInfo2 = treeNode.Tag as QuantityNodeTag;
              if (nodeInfo2 != null)
              {
                var quantityNode2 = nodeInfo2.QualNode as QuantityNode;
                if (quantityNode2 != null)
                {
                  quantityNode2.AddUnit = false;
                  var desBaseObj1 = nodeInfo2.BaseObj as BaseObject;

                  quantityNode2.OutDataList.Clear();
                  quantityNode2.GetQuantities(desBaseObj1);
                  quantityNode2.CreateElementInfo(detailsInfoList);

                  foreach (TreeNode treeNode2 in treeNode.Nodes)
                  foreach (TreeNode treeNode3 in treeNode2.Nodes)
                  {
                    //story -> storyPart
                    var nodeInfo3 = treeNode3.Tag as QuantityNodeTag;
                    if (nodeInfo3 != null)
                    {
                      var quantityNode3 = nodeInfo3.QualNode as QuantityNode;
                      if (quantityNode3 != null)
                      {
                        quantityNode3.AddUnit = false;
                        var desBaseObj3 = nodeInfo3.BaseObj as BaseObject;

                        quantityNode3.OutDataList.Clear();
                        quantityNode3.GetQuantities(desBaseObj3);
                        quantityNode3.CreateElementInfo(detailsInfoList);
                      }
                    }
                  }
                }
              }
            }
          }
        }
      }
      // The helper tree is disposed once its tags have been read.
      projTree.Dispose();
      using (var detailsForm = new DetailsForm(detailsInfoList))
      {
        // ShowDialog blocks until the form closes, so the final clear runs only afterwards.
        detailsForm.ShowDialog(Application.MDIWindow);
      }

      detailsInfoList.Clear();
    }

    private void OnSplitter1Resize(object sender, EventArgs e)
    {
      // Wired to detailsList.Resize, so the value column is refitted whenever the list changes
      // size.
      detailsList.Columns[1].AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent);
      detailsList.Refresh();
    }

    internal void RefreshTree()
    {
      quantitiesTree.RebuildProjectTree();
      detailsList.Items.Clear(); // the content refers to old references to the objects
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        // Removes the handlers added in the constructor so the event sources stop calling into
        // this control once it is disposed.
        Document.SelectedObjectsChanging -= OnSelectedObjectsChanging;
        Application.DocManager.ActiveViewChanged -= OnActiveViewChanged;
      }
      if (disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Creates the child controls, applies their resources and wires their events; the toolbar
    /// buttons are added in ToolButton order.
    /// </summary>
    private void InitializeComponent()
    {
      components = new Container();
      var resources = new ComponentResourceManager(typeof(QuantitySelectionControl));
      splitContainer1 = new SplitContainer();
      detailsList = new ListView();
      clmHeader1 = new ColumnHeader();
      clmHeader2 = new ColumnHeader();
      ultraPopupControlContainer1 = new UltraPopupControlContainer(components);
      dropDownElements = new UltraDropDownButton();
      panel1 = new Panel();
      toolBar = new ToolBar();
      toolBtnTree = new ToolBarButton();
      toolBtnList = new ToolBarButton();
      imageListToolbar = new ImageList(components);
      btnDetails = new Button();
      btnPosTexts = new Button();
      btnPosTextVisibility = new Button();
      quantitiesTree = new ProjectTreeView();
      ((ISupportInitialize)splitContainer1).BeginInit();
      splitContainer1.Panel1.SuspendLayout();
      splitContainer1.Panel2.SuspendLayout();
      splitContainer1.SuspendLayout();
      panel1.SuspendLayout();
      SuspendLayout();
      //
      // splitContainer1
      //
      resources.ApplyResources(splitContainer1, "splitContainer1");
      splitContainer1.Name = "splitContainer1";
      //
      // splitContainer1.Panel1
      //
      splitContainer1.Panel1.Controls.Add(quantitiesTree);
      resources.ApplyResources(splitContainer1.Panel1, "splitContainer1.Panel1");
      //
      // splitContainer1.Panel2
      //
      splitContainer1.Panel2.Controls.Add(detailsList);
      resources.ApplyResources(splitContainer1.Panel2, "splitContainer1.Panel2");
      //
      // detailsList
      //
      resources.ApplyResources(detailsList, "listViewElementDetails");
      detailsList.Columns.AddRange(new[] { clmHeader1, clmHeader2 });
      detailsList.HeaderStyle = ColumnHeaderStyle.None;
      detailsList.HideSelection = false;
      detailsList.Name = "listViewElementDetails";
      detailsList.ShowGroups = false;
      detailsList.TileSize = new Size(680, 30);
      detailsList.UseCompatibleStateImageBehavior = false;
      detailsList.View = View.Details;
      detailsList.Resize += OnSplitter1Resize;
      //
      // clmHeader1
      //
      resources.ApplyResources(clmHeader1, "clmHeader1");
      //
      // clmHeader2
      //
      resources.ApplyResources(clmHeader2, "clmHeader2");
      //
      // dropDownElements
      //
      resources.ApplyResources(dropDownElements, "dropDownElements");
      dropDownElements.Name = "dropDownElements";
      dropDownElements.ClosedUp += OnTypesFilterClosedUp;
      //
      // panel1
      //
      panel1.Controls.Add(toolBar);
      resources.ApplyResources(panel1, "panel1");
      panel1.Name = "panel1";
      //
      // toolBar
      //
      toolBar.Buttons.AddRange(new[] { toolBtnTree, toolBtnList });
      resources.ApplyResources(toolBar, "toolBar");
      toolBar.ImageList = imageListToolbar;
      toolBar.Name = "toolBar";
      toolBar.ButtonClick += OnToolBarButtonClick;
      //
      // toolBtnTree
      //
      toolBtnTree.Name = "toolBtnTree";
      toolBtnTree.Style = ToolBarButtonStyle.ToggleButton;
      //
      // toolBtnList
      //
      toolBtnList.Name = "toolBtnList";
      toolBtnList.Style = ToolBarButtonStyle.ToggleButton;
      //
      // imageListToolbar
      //
      imageListToolbar.ImageStream = (ImageListStreamer)resources.GetObject("imageListToolbar.ImageStream");
      imageListToolbar.TransparentColor = Color.Transparent;
      imageListToolbar.Images.SetKeyName(0, "ProjTree2.png");
      imageListToolbar.Images.SetKeyName(1, "Liste2.png");
      //
      // btnDetails
      //
      resources.ApplyResources(btnDetails, "btnDetails");
      btnDetails.Name = "btnDetails";
      btnDetails.UseVisualStyleBackColor = true;
      btnDetails.Click += OnBtnDetailsClick;
      //
      // btnPosTexts
      //
      resources.ApplyResources(btnPosTexts, "btnPosTexts");
      btnPosTexts.Name = "btnPosTexts";
      btnPosTexts.UseVisualStyleBackColor = true;
      btnPosTexts.Click += OnBtnPosTextsClick;
      //
      // btnPosTextVisibility
      //
      resources.ApplyResources(btnPosTextVisibility, "btnPosTextVisibility");
      btnPosTextVisibility.Name = "btnPosTextVisibility";
      btnPosTextVisibility.UseVisualStyleBackColor = true;
      btnPosTextVisibility.Click += OnBtnPosTextVisibilityClick;
      //
      // quantitiesTree
      //
      resources.ApplyResources(quantitiesTree, "quantitiesTree");
      quantitiesTree.DrawMode = TreeViewDrawMode.OwnerDrawText;
      quantitiesTree.HideSelection = false;
      quantitiesTree.Name = "quantitiesTree";
      quantitiesTree.AfterSelect += OnQuantityTreeAfterSelect;
      //
      // QuantitySelectionControl
      //
      resources.ApplyResources(this, "$this");
      AutoScaleMode = AutoScaleMode.Font;
      Controls.Add(btnPosTextVisibility);
      Controls.Add(btnPosTexts);
      Controls.Add(splitContainer1);
      Controls.Add(btnDetails);
      Controls.Add(panel1);
      Controls.Add(dropDownElements);
      Name = "QuantitySelectionControl";
      splitContainer1.Panel1.ResumeLayout(false);
      splitContainer1.Panel2.ResumeLayout(false);
      ((ISupportInitialize)splitContainer1).EndInit();
      splitContainer1.ResumeLayout(false);
      panel1.ResumeLayout(false);
      panel1.PerformLayout();
      ResumeLayout(false);
    }

    private void OnBtnPosTextsClick(object sender, EventArgs e)
    {
      AECManager.OnAutoPosTextClick(Application.ActiveView);
    }

    private void OnBtnPosTextVisibilityClick(object sender, EventArgs e)
    {
      // Toggles BChildTextPosition in the active view's excluded types; the icon shows the new
      // state and AdjustVisibility applies it to the view.
      if (Application.ActiveView.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof(BChildTextPosition)))
      {
        Application.ActiveView.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Remove(typeof(BChildTextPosition));
        btnPosTextVisibility.Image = ResourceHelper.LoadBitmap("imgVisible24");
      }
      else
      {
        Application.ActiveView.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BChildTextPosition));
        btnPosTextVisibility.Image = ResourceHelper.LoadBitmap("imgInvisible24");
      }
      Application.ActiveView.ViewMap.ViewMan.AdjustVisibility();
    }

    private void OnActiveViewChanged(ViewEventArgs e)
    {
      // Both buttons are enabled only when the active view's manager is a ViewManTopView; a
      // missing view or map yields false.
      btnPosTexts.Enabled = Application.ActiveView?.ViewMap?.ViewMan is ViewManTopView;
      btnPosTextVisibility.Enabled = Application.ActiveView?.ViewMap?.ViewMan is ViewManTopView;

      var viewMap = Application.ActiveView?.ViewMap;
      // The icon is synced to the newly active view's own exclusion set; without a map it keeps
      // its previous image.
      if (viewMap != null)
      {
        if (viewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof(BChildTextPosition)))
        {
          btnPosTextVisibility.Image = ResourceHelper.LoadBitmap("imgInvisible24");
        }
        else
        {
          btnPosTextVisibility.Image = ResourceHelper.LoadBitmap("imgVisible24");
        }
      }
    }
  }
}
