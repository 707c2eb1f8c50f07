/*
 * Shows excavation items in a checkable tree beside a 3D preview and sums their volumes and areas.
 * On page init it takes the item list from the dialog data, building it when absent, adds one
 * child node per item under a root terrain node, totals the project excavation and hands the
 * preview to the data. Clicking a node spreads its check state over its subtree and the items'
 * scene node visibility; clicking or selecting recolors the preview and refills the current
 * totals. The updatingTree flag decides which of these steps run.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.Terrain.Resources;
using System.Linq;
using System.Windows.Forms;
using System.Text;
using Torvolio.Preview;
using Application = Torvolio.CyCore.Application;
using Color = System.Drawing.Color;
using Font = System.Drawing.Font;
using Point = System.Drawing.Point;
using Size = System.Drawing.Size;

#endregion

namespace Torvolio.PlugIns.Terrain.Excavation
{
  public class TerrainElementsPropertiesPage : CyUserDialogPage
  {
    /// <summary>
    /// The three preview colors are assigned in OnInitDialogPage only when a terrain foil was
    /// found; SelectNode applies them to each item's scene nodes.
    /// </summary>
    private Torvolio.CyVisu.Color4 selectedExcavationColor;
    private Torvolio.CyVisu.Color4 unselectedColor;
    private Torvolio.CyVisu.Color4 selectedMainColor;
    /// <summary>
    /// While set, CheckNodes returns at once and NodeMouseClick ignores the click; it is raised
    /// during initial checking and during AfterSelect.
    /// </summary>
    private bool updatingTree;
    private IContainer components;
    private TreeView treeExcavations;
    private TorvolioPreview torvolioPreview;
    private GroupBox grpCurrentVolume;
    private NumericEditor numCurrentVolume;
    private NumericEditor numCurrentExcavation;
    private Label lblVolumeOverall;
    private Label lblExcavation;
    private GroupBox grpProjectVolume;
    private NumericEditor numProjectExcavation;
    private Label lblExcavationOverall;
    private GroupBox grpPreview;
    private CheckBox chkHideTerrain;
    private NumericEditor numArea;
    private Label lblArea;

    public TerrainElementsPropertiesPage() : this(false)
    {
    }

    public TerrainElementsPropertiesPage(bool preInitialize)
    {
      // Pre-initialization reads only the page size and caption from resources and creates no
      // controls; PostInitialize builds them later.
      if (preInitialize)
      {
        preInitialized = true;
        var resources = new System.Resources.ResourceManager(typeof(TerrainElementsPropertiesPage));
        preInitSize = (Size) resources.GetObject("$this.Size");
        preInitText = resources.GetString("$this.Text");
        return;
      }
      InitializeControls();
    }

    /// <summary> 
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      // Reset to zero so the total holds only the volumes summed in the loop below.
      numProjectExcavation.Value = 0.0;
      var excavationProperties = Data as ExcavationProperties;
      if (excavationProperties != null)
      {
        // Building both lists here ensures an item list exists before the loop below reads it.
        if (excavationProperties.Excavationelements2 == null)
          { excavationProperties.SetExcavationelements(); excavationProperties.SetExcavationelements2(); }
        // Get the excavation list.
        List<ExcavationItem> excavationItems = excavationProperties.Excavationelements2;
        // With several terrains the foil of the last one in the list is kept; below it is only
        // checked for null.
        BFoil bFoil = null;
        foreach (IBaseObject baseObject in Application.ActiveDocument.FoilShell.BaseObjectList)
        {
          var tb = baseObject as BaseTerrain;
          if (tb != null)
          {
            bFoil = tb.Foil;
          }
        }

        if (Application.ActiveDocument != null)
          AECManager.GetEnvironment(Application.ActiveDocument);

        // Without any terrain the tree stays empty, the preview is not handed over and the colors
        // stay unset.
        if (bFoil != null)
        {
          var rootNode = new TreeNode(Strings.strTerrain);
          treeExcavations.Nodes.Add(rootNode);
          treeExcavations.SelectedNode = rootNode;
          foreach (ExcavationItem item in excavationItems)
          {
            // Example: items of 12.5 and 7.5 give a project excavation of 20.
            numProjectExcavation.Value += item.Volume;

            var node = new TreeNode(item.NameAndVolume);
            node.Tag = item;
            rootNode.Nodes.Add(node);
          }

          excavationProperties.Preview3DElements = torvolioPreview;
          excavationProperties.DoElementPre();
          selectedExcavationColor = new Color4(Color.Red);
          unselectedColor = new Color4(Color.LightGray);
          selectedMainColor = new Color4(Color.LightGreen);
          treeExcavations.ExpandAll();
        }
      }

      // Runs even without data, so Nodes[0] may be missing and is checked first.
      try
      {
        updatingTree = true;
        if (treeExcavations.Nodes.Count > 0)
        foreach (TreeNode treeNode in GetNodes(treeExcavations.Nodes[0]))
        {
          // GetNodes returns the root too, so the root and every item start checked.
          treeNode.Checked = true;
        }
      }
      finally
      {
        updatingTree = false;
      }
      base.OnInitDialogPage(sender, e);
    }

    /// <summary>
    /// Gets and sets data to and from the contents of the page controls.
    /// </summary>
    /// <param name="updateDialogData">If <b>true</b> data is set from the page,
    /// if <b>false</b> data is retrieved and set to the page controls.</param>
    /// <returns>A result code: <b>UpdateDialogDataOK</b> if page is updated when setting data from page,
    /// <b>UpdateDialogDataSetPageControls</b> if page controls are updated from data,
    /// <b>UpdateDialogDataNotAvailable</b> if no dialog data is available to the page, 
    /// <b>UpdateDialogDataCanceled</b> if updating was canceled.</returns>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      // Prevent from event processing.
      if (updatingDialogData)
        return UpdateDialogDataResult.UpdateDialogDataCanceled;
      // Set flag for updating dialog data.
      updatingDialogData = true;

      UpdateDialogDataResult result;

      // Check if dialog is available.
      if (!(Data is ExcavationProperties))
      {
        updatingDialogData = false;
        return UpdateDialogDataResult.UpdateDialogDataNotAvailable;
      }

      // 1.: User selected values from page.
      //     Set data from page: 
      //     Retrieve all data from the page and store the values to the property structure.
      if (updateDialogData)
      {
        // No values move in either direction; the two branches differ only in the result code they
        // report.
        result = UpdateDialogDataResult.UpdateDialogDataOK;
      }
      else
      {
        // 2.: Set data to page: 
        //     Retrieve from the structure and set all data to the page controls.
        result = UpdateDialogDataResult.UpdateDialogDataSetPageControls;
      }
      updatingDialogData = false;
      return result;
    }

    private void InitializeControls()
    {
      InitializeComponent();
    }

    /// <summary>
    /// Builds the controls that the pre-initializing constructor skipped.
    /// </summary>
    public override void PostInitialize()
    {
      base.PostInitialize();
      InitializeControls();
    }

    private void treeExcavations_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
    {
      // SelectNode runs with the flag clear, so CheckNodes inside it does spread the clicked
      // node's check state over its subtree.
      if (!updatingTree)
      {
        try
        {
          SelectNode(e.Node);
        }
        finally
        {
          updatingTree = false;
        }
      }
    }

    /// <summary>
    /// Paints all items unselected, then paints the items at and below selectedNode and sums their
    /// excavation volume, main solid volume and area into the current fields. Example: selecting
    /// the root sums all items; selecting one item with volume 3 and area 10 shows 3 and 10. The
    /// tree must already hold a root node.
    /// </summary>
    private void SelectNode(TreeNode selectedNode)
    {
      CheckNodes(selectedNode);

      foreach (TreeNode item in GetNodes(treeExcavations.Nodes[0]))
      {
        var tag = item.Tag as ExcavationItem;
        if (tag != null)
        {
          if (tag.Node != null)
          {
            tag.Node.Material.BaseColor = unselectedColor;
          }
          // MainNode is used without a null check, so each tagged item needs one, while Node may
          // be null.
          tag.MainNode.Material.BaseColor = unselectedColor;
        }
      }
      List<TreeNode> nodes = GetNodes(selectedNode);
      numCurrentExcavation.Value = 0.0;
      numCurrentVolume.Value = 0.0;
      numArea.Value = 0.0;
      foreach (TreeNode item2 in nodes)
      {
        var tag2 = item2.Tag as ExcavationItem;
        if (tag2 != null)
        {
          numCurrentExcavation.Value += tag2.Volume;
          // The main solid's volume is computed again on each selection rather than stored in the
          // item.
          numCurrentVolume.Value += tag2.MainSolid.Volume();
          numArea.Value += tag2.Area;
          if (tag2.Node != null)
          {
            tag2.Node.Material.BaseColor = selectedExcavationColor;
          }
          tag2.MainNode.Material.BaseColor = selectedMainColor;
        }
      }
      torvolioPreview.Refresh();
    }

    /// <summary>
    /// Returns rootNode followed by its descendants in depth-first order, down to five levels below
    /// it; anything deeper is not included.
    /// </summary>
    private List<TreeNode> GetNodes(TreeNode rootNode)
    {
      var nodes = new List<TreeNode>();
      nodes.Add(rootNode);
      foreach (TreeNode item in rootNode.Nodes)
      {
        nodes.Add(item);
        foreach (TreeNode item2 in item.Nodes)
        {
          nodes.Add(item2);
          foreach (TreeNode item3 in item2.Nodes)
          {
            nodes.Add(item3);
            foreach (TreeNode item4 in item3.Nodes)
            {
              nodes.Add(item4);
              foreach (TreeNode item5 in item4.Nodes)
              {
                nodes.Add(item5);
              }
            }
          }
        }
      }
      return nodes;
    }

    private void chkHideTerrain_CheckedChanged(object sender, EventArgs e)
    {
      var excavationProperties = Data as ExcavationProperties;
      if (excavationProperties != null)
      {
        // Checked hides PreviewNode2 and unchecked shows it again; the preview is redrawn right
        // away.
        excavationProperties.PreviewNode2.Visible = !chkHideTerrain.Checked;
        torvolioPreview.Refresh();
      }
    }

    private void treeExcavations_AfterCheck(object sender, TreeViewEventArgs e)
    {
    }

    private void treeExcavations_AfterSelect(object sender, TreeViewEventArgs e)
    {
      // Setting the flag first makes CheckNodes skip, so a selection alone recolors and totals but
      // changes no check marks or visibility.
      updatingTree = true;
      try
      {
        SelectNode(e.Node);
      }
      finally
      {
        updatingTree = false;
      }
    }

    /// <summary>
    /// Copies parentNode's check state to itself and to all nodes GetNodes returns below it, and
    /// shows or hides their items' scene nodes to match.
    /// </summary>
    private void CheckNodes(TreeNode parentNode)
    {
      if (!updatingTree)
      {
        updatingTree = true;
        try
        {
          foreach (TreeNode item in GetNodes(parentNode))
          {
            item.Checked = parentNode.Checked;
            var tag = item.Tag as ExcavationItem;
            if (tag != null)
            {
              if (tag.Node != null)
              {
                tag.Node.Visible = parentNode.Checked;
              }
              tag.MainNode.Visible = parentNode.Checked;
            }
          }
        }
        finally
        {
          updatingTree = false;
        }
        torvolioPreview.Refresh();
      }
    }

    /// <summary>
    /// Creates and lays out the page's controls from resources and wires the tree and hide-terrain
    /// handlers.
    /// </summary>
    private void InitializeComponent()
    {
      var componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof (TerrainElementsPropertiesPage));
      treeExcavations = new TreeView();
      torvolioPreview = new TorvolioPreview();
      grpCurrentVolume = new GroupBox();
      numArea = new NumericEditor();
      lblArea = new Label();
      numCurrentVolume = new NumericEditor();
      numCurrentExcavation = new NumericEditor();
      lblVolumeOverall = new Label();
      lblExcavation = new Label();
      grpProjectVolume = new GroupBox();
      numProjectExcavation = new NumericEditor();
      lblExcavationOverall = new Label();
      grpPreview = new GroupBox();
      chkHideTerrain = new CheckBox();
      grpCurrentVolume.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize) (numArea)).BeginInit();
      ((System.ComponentModel.ISupportInitialize) (numCurrentVolume)).BeginInit();
      ((System.ComponentModel.ISupportInitialize) (numCurrentExcavation)).BeginInit();
      grpProjectVolume.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize) (numProjectExcavation)).BeginInit();
      grpPreview.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize) (this)).BeginInit();
      SuspendLayout();
      // 
      // treeExcavations
      // 
      treeExcavations.CheckBoxes = true;
      treeExcavations.HideSelection = false;
      componentResourceManager.ApplyResources(treeExcavations, "treeExcavations");
      treeExcavations.Name = "treeExcavations";
      treeExcavations.AfterCheck += treeExcavations_AfterCheck;
      treeExcavations.AfterSelect += treeExcavations_AfterSelect;
      treeExcavations.NodeMouseClick += treeExcavations_NodeMouseClick;
      // 
      // TorvolioPreview
      // 
      torvolioPreview.AllowTorvolioTransfer = false;
      torvolioPreview.AllowDrop = true;
      torvolioPreview.BackColor = Color.LightSteelBlue;
      torvolioPreview.BackgroundBottomColor = Color.FromArgb(((Int32) (((Byte) (0)))), ((Int32) (((Byte) (127)))), ((Int32) (((Byte) (255)))), ((Int32) (((Byte) (127)))));
      torvolioPreview.BackgroundColor = Color.FromArgb(((Int32) (((Byte) (176)))), ((Int32) (((Byte) (196)))), ((Int32) (((Byte) (222)))));
      torvolioPreview.BackgroundHighColor = Color.FromArgb(((Int32) (((Byte) (0)))), ((Int32) (((Byte) (127)))), ((Int32) (((Byte) (127)))), ((Int32) (((Byte) (255)))));
      torvolioPreview.BackgroundLowColor = Color.FromArgb(((Int32) (((Byte) (0)))), ((Int32) (((Byte) (0)))), ((Int32) (((Byte) (102)))), ((Int32) (((Byte) (0)))));
      torvolioPreview.BackgroundMode = BackgroundMode.BottomBlueToCentralGreenToTopNight;
      torvolioPreview.BackgroundTopColor = Color.FromArgb(((Int32) (((Byte) (0)))), ((Int32) (((Byte) (0)))), ((Int32) (((Byte) (0)))), ((Int32) (((Byte) (102)))));
      torvolioPreview.BackpicURL = "";
      torvolioPreview.CurrentObject = null;
      torvolioPreview.DisplayMode = DisplayMode.Shaded;
      componentResourceManager.ApplyResources(torvolioPreview, "TorvolioPreview");
      torvolioPreview.DrawSnapGhost = true;
      torvolioPreview.FixedLineColor = Color.Black;
      torvolioPreview.FixedLines = false;
      torvolioPreview.InternalLightsOn = true;
      torvolioPreview.MaterialBasePath = "";
      torvolioPreview.MeasurementFactor = 1D;
      torvolioPreview.MeasurementLabel = "m";
      torvolioPreview.MeasurementsVisible = true;
      torvolioPreview.MenuEnabled = true;
      torvolioPreview.Name = "TorvolioPreview";
      torvolioPreview.ObjectBasePath = "";
      torvolioPreview.ObjectsLightsOn = false;
      torvolioPreview.ObjectURL = "";
      torvolioPreview.Ortho = false;
      torvolioPreview.PhiPsiLocked = false;
      torvolioPreview.PickRadius = 7.5D;
      torvolioPreview.RayAntialias = AntialiasMode.Medium;
      torvolioPreview.ShowFaceNormals = false;
      torvolioPreview.ShowVertexNormals = false;
      torvolioPreview.SnapEditing = false;
      torvolioPreview.SnapEnabled = true;
      torvolioPreview.SnapPointColor = Color.FromArgb(((Int32) (((Byte) (0)))), ((Int32) (((Byte) (127)))), ((Int32) (((Byte) (0)))), ((Int32) (((Byte) (0)))));
      torvolioPreview.SnapPointHighlightColor = Color.FromArgb(((Int32) (((Byte) (0)))), ((Int32) (((Byte) (255)))), ((Int32) (((Byte) (255)))), ((Int32) (((Byte) (0)))));
      torvolioPreview.SnapPointRadius = 16;
      torvolioPreview.SnapPointsVisible = false;
      torvolioPreview.SnapPointTransparency = 0.25D;
      torvolioPreview.SnapRadius = 0.3D;
      torvolioPreview.SnapsOn = SnapFlags.Subpoints | SnapFlags.Edge | SnapFlags.Face | SnapFlags.Background;
      torvolioPreview.TextureBasePath = "";
      torvolioPreview.UIEnabled = true;
      torvolioPreview.ViewLocked = false;
      torvolioPreview.Zoom = 100D;
      // 
      // grpCurrentVolume
      // 
      grpCurrentVolume.Controls.Add(numArea);
      grpCurrentVolume.Controls.Add(lblArea);
      grpCurrentVolume.Controls.Add(numCurrentVolume);
      grpCurrentVolume.Controls.Add(numCurrentExcavation);
      grpCurrentVolume.Controls.Add(lblVolumeOverall);
      grpCurrentVolume.Controls.Add(lblExcavation);
      componentResourceManager.ApplyResources(grpCurrentVolume, "grpCurrentVolume");
      grpCurrentVolume.Name = "grpCurrentVolume";
      grpCurrentVolume.TabStop = false;
      // 
      // numArea
      // 
      numArea.BackColor = Color.Transparent;
      componentResourceManager.ApplyResources(numArea, "numArea");
      numArea.MaxValue = 10000000000D;
      numArea.Name = "numArea";
      numArea.Value = 0D;
      numArea.ValueType = NumericValueType.Area;
      // 
      // lblArea
      // 
      componentResourceManager.ApplyResources(lblArea, "lblArea");
      lblArea.Name = "lblArea";
      // 
      // numCurrentVolume
      // 
      numCurrentVolume.BackColor = Color.Transparent;
      componentResourceManager.ApplyResources(numCurrentVolume, "numCurrentVolume");
      numCurrentVolume.MaxValue = 10000000000D;
      numCurrentVolume.Name = "numCurrentVolume";
      numCurrentVolume.Value = 0D;
      numCurrentVolume.ValueType = NumericValueType.Volume;
      // 
      // numCurrentExcavation
      // 
      numCurrentExcavation.BackColor = Color.Transparent;
      componentResourceManager.ApplyResources(numCurrentExcavation, "numCurrentExcavation");
      numCurrentExcavation.MaxValue = 10000000000D;
      numCurrentExcavation.Name = "numCurrentExcavation";
      numCurrentExcavation.Value = 0D;
      numCurrentExcavation.ValueType = NumericValueType.Volume;
      // 
      // lbVolumeOVerall
      // 
      componentResourceManager.ApplyResources(lblVolumeOverall, "lbVolumeOVerall");
      lblVolumeOverall.Name = "lbVolumeOVerall";
      // 
      // lblExcavation
      //
      componentResourceManager.ApplyResources(lblExcavation, "lblExcavation");
      lblExcavation.Name = "lblExcavation";
      // 
      // grpProjectVolume
      // 
      grpProjectVolume.Controls.Add(numProjectExcavation);
      grpProjectVolume.Controls.Add(lblExcavationOverall);
      componentResourceManager.ApplyResources(grpProjectVolume, "grpProjectVolume");
      grpProjectVolume.Name = "grpProjectVolume";
      grpProjectVolume.TabStop = false;
      // 
      // numProjectExcavation
      // 
      numProjectExcavation.BackColor = Color.Transparent;
      componentResourceManager.ApplyResources(numProjectExcavation, "numProjectExcavation");
      numProjectExcavation.MaxValue = 10000000000D;
      numProjectExcavation.Name = "numProjectExcavation";
      numProjectExcavation.Value = 0D;
      numProjectExcavation.ValueType = NumericValueType.Volume;
      // 
      // lblExcavationOverall
      // 
      componentResourceManager.ApplyResources(lblExcavationOverall, "lblExcavationOverall");
      lblExcavationOverall.Name = "lblExcavationOverall";
      // 
      // groupBox1
      // 
      grpPreview.Controls.Add(chkHideTerrain);
      grpPreview.Controls.Add(torvolioPreview);
      componentResourceManager.ApplyResources(grpPreview, "groupBox1");
      grpPreview.Name = "groupBox1";
      grpPreview.TabStop = false;
      // 
      // chkHideTerrain
      // 
      componentResourceManager.ApplyResources(chkHideTerrain, "chkHideTerrain");
      chkHideTerrain.Name = "chkHideTerrain";
      chkHideTerrain.UseVisualStyleBackColor = true;
      chkHideTerrain.CheckedChanged += chkHideTerrain_CheckedChanged;
      // 
      // TerrainElementsPropertiesPage
      // 
      Controls.Add(grpPreview);
      Controls.Add(grpProjectVolume);
      Controls.Add(grpCurrentVolume);
      Controls.Add(treeExcavations);
      Name = "TerrainElementsPropertiesPage";
      componentResourceManager.ApplyResources(this, "$this");
      grpCurrentVolume.ResumeLayout(false);
      grpCurrentVolume.PerformLayout();
      ((System.ComponentModel.ISupportInitialize) (numArea)).EndInit();
      ((System.ComponentModel.ISupportInitialize) (numCurrentVolume)).EndInit();
      ((System.ComponentModel.ISupportInitialize) (numCurrentExcavation)).EndInit();
      grpProjectVolume.ResumeLayout(false);
      grpProjectVolume.PerformLayout();
      ((System.ComponentModel.ISupportInitialize) (numProjectExcavation)).EndInit();
      grpPreview.ResumeLayout(false);
      grpPreview.PerformLayout();
      ((System.ComponentModel.ISupportInitialize) (this)).EndInit();
      ResumeLayout(false);
    }
  }
}
