/*
 * Builds a page that sorts the project's excavation items into a checkable tree under a terrain
 * root, grouped by element type, and shows them in a 3D preview. OnInitDialogPage fills the tree
 * from the ExcavationProperties in Data, adds up the project volume as items are placed, and hands
 * the preview control to that data object. Clicking a node recolours the preview and totals the
 * volumes at and below that node. Checking a node passes its state down the tree and shows or
 * hides the matching scene nodes. The internalStateChange flag is shared by initialisation and the
 * check handler, so check changes made by the code do not re-enter that cascade.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.Terrain.Excavation;

#endregion

namespace Torvolio.PlugIns.Terrain.Excavation
{
  /// <summary>
  /// Dialog page showing the excavations of the project in a tree and a 3D preview.
  /// </summary>
  public class ExcavationPropertiesPage : CyUserDialogPage
  {
    /// <summary>
    /// Preview colours: activeColor marks the excavation nodes of the clicked branch, currentColor
    /// marks their main nodes, and inactiveColor is applied to every other item first. They are
    /// only assigned in OnInitDialogPage, and only when Data holds ExcavationProperties.
    /// </summary>
    private Color4 activeColor;
    private Color4 inactiveColor;
    private Color4 currentColor;
    /// <summary>
    /// True while the code itself changes check states in the tree. treeExcavations_AfterCheck
    /// returns at once while it is set, which stops the cascade from re-entering itself and keeps
    /// the initial checking from changing visibility.
    /// </summary>
    private bool internalStateChange;
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.TreeView treeExcavations;
    private Torvolio.Preview.TorvolioPreview torvolioPreview1;
    private System.Windows.Forms.GroupBox grpCurrentVolume;
    private NumericEditor numCurrentVolume;
    private NumericEditor numCurrentExcavation;
    private System.Windows.Forms.Label lbVolumeOVerall;
    private System.Windows.Forms.Label lblExcavation;
    private System.Windows.Forms.GroupBox grpProjectVolume;
    private NumericEditor numProjectExcavation;
    private System.Windows.Forms.Label lblExcavationOverall;
    private System.Windows.Forms.GroupBox groupBox1;
    private System.Windows.Forms.CheckBox chkHideTerrain;

    #region Constructors
    /// <summary>
    /// Creates an instance of ExcavationPropertiesPage
    /// </summary>
		public ExcavationPropertiesPage() : this(false)
    {
    }

    /// <summary>
    /// Creates an instance of ExcavationPropertiesPage
    /// </summary>
    /// <param name="preInitialize">If true, no dialog items will be initialized. 
    /// Instead only the size and the text of the page are read from the resources.</param>
		public ExcavationPropertiesPage(bool preInitialize)
    {
      // A pre-initialised page only reports its size and caption from the resources; its controls
      // are built later by PostInitialize.
      if (preInitialize)
      {
        preInitialized = true;
        System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ExcavationPropertiesPage));
        preInitSize = (System.Drawing.Size)(resources.GetObject("$this.Size"));
        preInitText = resources.GetString("$this.Text");      
      }
      else
      {
        InitializeComponent();

      }
    }
    #endregion

    #region dispose

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #endregion

    #region handler

    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      // The project total is reset first because AddToTreeArea adds the volume of each item it
      // places on top of the current value.
      numProjectExcavation.Value = 0;
      ExcavationProperties props = Data as ExcavationProperties;
      if (props!=null)
      {
        // The item lists are filled lazily; both setters run together whenever the first list is
        // still null.
        if (props.Excavationelements==null)
          { props.SetExcavationelements(); props.SetExcavationelements2(); }
        List<ExcavationItem> excavations = props.Excavationelements;
       
        BFoil terrain = null;
        // Scans the active document's objects for terrain. If there are several, the foil of the
        // last one found is used.
        foreach (IBaseObject bObject in Torvolio.CyCore.Application.ActiveDocument.FoilShell.BaseObjectList)
        {
          BaseTerrain t = bObject as BaseTerrain;
          if (t!=null)
            terrain = t.Foil;
        }

        if (Torvolio.CyCore.Application.ActiveDocument!=null)
        {
          AECManager.GetEnvironment(Torvolio.CyCore.Application.ActiveDocument);
        }
        
        // Without terrain no nodes are added, so the tree stays empty and the project total stays
        // 0.
        if (terrain!=null)
        {
          TreeNode rootNode = new TreeNode(Torvolio.PlugIns.Terrain.Resources.Strings.strTerrain);
          treeExcavations.Nodes.Add(rootNode);
          treeExcavations.SelectedNode = rootNode;
          // Each item goes into one category by its type, and foundations are split on IsBasePlate
          // into base plates and other foundations. Items of any other type get no node and do not
          // count toward the project total.
          foreach (ExcavationItem excavationBaseSolidCollecion in excavations)
          {
            if (excavationBaseSolidCollecion.ExcavationType==typeof(BBuilding))
              AddToTreeArea(rootNode, excavationBaseSolidCollecion, typeof (BBuilding), Torvolio.CaltaRa.ResourceHelper.GetString("strBuildingPlural"));
            else if (excavationBaseSolidCollecion.ExcavationType==typeof(BaseFoundation) && excavationBaseSolidCollecion.IsBasePlate)
              AddToTreeArea(rootNode, excavationBaseSolidCollecion, typeof(BaseFoundation), Torvolio.PlugIns.Terrain.Resources.Strings.strBasPlatePlural);
            else if (excavationBaseSolidCollecion.ExcavationType==typeof(BaseFoundation) && !excavationBaseSolidCollecion.IsBasePlate)
              AddToTreeArea(rootNode, excavationBaseSolidCollecion, typeof(BaseFoundation), Torvolio.CaltaRa.ResourceHelper.GetString("strFoundationPlural"));
            else if (excavationBaseSolidCollecion.ExcavationType==typeof(BaseStripFoundation))
              AddToTreeArea(rootNode, excavationBaseSolidCollecion, typeof(BaseStripFoundation), Torvolio.CaltaRa.ResourceHelper.GetString("strStripFoundationPlural"));
            else if (excavationBaseSolidCollecion.ExcavationType==typeof(BaseSolidSubtraction))
              AddToTreeArea(rootNode, excavationBaseSolidCollecion, typeof(BaseSolidSubtraction), Torvolio.PlugIns.Terrain.Resources.Strings.strSubstraction);
          }
        }
        // The data object receives the preview control before CreatePreviewObject is called on it.
        props.Preview3D = torvolioPreview1;
        props.CreatePreviewObject();
        activeColor = new Color4(Color.Red);
        inactiveColor = new Color4(Color.LightGray);
        currentColor = new Color4(Color.LightGreen);
        treeExcavations.ExpandAll();
      }

      // Every node is checked while internalStateChange is set, so AfterCheck does not run its
      // cascade and refresh once per node; only the check marks change here. The finally block
      // clears the flag even if setting a check throws.
      try
      {
        internalStateChange = true;
        if (treeExcavations.Nodes.Count > 0)
        {
          foreach (TreeNode node in GetNodes(treeExcavations.Nodes[0]))
          {
            node.Checked = true;
          }
        }
      }
      finally
      {
        internalStateChange = false;
      }

      base.OnInitDialogPage (sender, e);
    }

    /// <summary>
    /// Adds one item node under the category node called name, creates that category under mainNode
    /// on first use, and adds the item's volume to the project total. Example: two buildings of 120
    /// and 80 give one category with two children and a total of 200. An item whose ExcavationType
    /// differs from type is ignored.
    /// </summary>
    private void AddToTreeArea(TreeNode mainNode, ExcavationItem excavationBaseSolidCollecion, System.Type type, string name)
    {
      TreeNode node = new TreeNode(excavationBaseSolidCollecion.NameAndVolume);
      if (excavationBaseSolidCollecion.ExcavationType!=type)
        return;
      // Find matches the Name key through all descendants. Because the category's Name is set to
      // its caption, later items of the same category find the node created here.
      TreeNode[] res = mainNode.Nodes.Find(name, true);
      TreeNode buildingNode;
      if (res.Length==0)
      {
        buildingNode = new TreeNode(name);
        buildingNode.Name = name;
        mainNode.Nodes.Add(buildingNode);
      }
      else
        buildingNode = res[0];
      // The Tag links the tree node to its item, and the click and check handlers read it. Nodes
      // without a Tag, the root and the categories, are skipped there.
      node.Tag = excavationBaseSolidCollecion;

      buildingNode.Nodes.Add(node);
      numProjectExcavation.Value += excavationBaseSolidCollecion.Volume;
    }


    /// <summary>
    /// Writes nothing back. The updatingDialogData flag returns NoChanges on re-entry, and Data
    /// that is not ExcavationProperties gives IllegalData. Otherwise the result only echoes the
    /// request as Updated or Uptodate. The flag is cleared on both of the other return paths.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      if (updatingDialogData) return UpdateDialogDataResult.NoChanges;
      
      updatingDialogData = true;
      
      if (!(Data is ExcavationProperties))
      {
        updatingDialogData = false;
        return UpdateDialogDataResult.IllegalData;
      }
      else
      {
        UpdateDialogDataResult retVal = (updateDialogData ? UpdateDialogDataResult.Updated :
                                                            UpdateDialogDataResult.Uptodate);
        updatingDialogData = false;
        return retVal;
      }
      
    }

    private void InitializeComponent()
    {
      InitializeDesignerComponents();
    }

    /// <summary>
    /// Builds the controls for a page created with preInitialize set, after the base
    /// post-initialisation has run.
    /// </summary>
    public override void PostInitialize()
    {
      base.PostInitialize ();

      InitializeComponent();
    }
    #endregion

    /// <summary>
    /// Resets every item in the tree to the inactive colour, then sums and colours the clicked node
    /// and its descendants. numCurrentExcavation gets the excavation volume only, while
    /// numCurrentVolume also adds each item's main solid. Example: an item with excavation 50 and
    /// main solid 30 shows 50 and 80. Clicking a category sums all of its items; clicking the root
    /// sums them all.
    /// </summary>
    private void treeExcavations_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
    {
      // The reset covers the whole tree so that an earlier selection does not stay highlighted.
      foreach (TreeNode node in GetNodes(treeExcavations.Nodes[0]))
      {
        ExcavationItem collection = node.Tag as ExcavationItem;
        if (collection!=null)
        {
          collection.Node.Material.BaseColor = inactiveColor;
          collection.MainNode.Material.BaseColor = inactiveColor;
        }
      }
      List<TreeNode> selectedNodes = GetNodes(e.Node);
      numCurrentExcavation.Value = 0;
      numCurrentVolume.Value = 0;
      foreach (TreeNode node in selectedNodes)
      {
        ExcavationItem collection = node.Tag as ExcavationItem;
        if (collection!=null)
        {
          numCurrentExcavation.Value += collection.Volume;
          numCurrentVolume.Value += collection.Volume + collection.MainSolid.Volume();
          // The excavation node takes the active colour and the main node takes the current
          // colour.
          collection.Node.Material.BaseColor = activeColor;
          collection.MainNode.Material.BaseColor = currentColor;
        }
      }
      // Redraws the preview so the colour changes become visible.
      torvolioPreview1.Refresh();
    }

    /// <summary>
    /// Flattens node and its descendants into a list in tree order, each parent before its
    /// children, down to five levels below node; deeper nodes are not included. The tree built here
    /// has two levels below the root.
    /// </summary>
    private List<TreeNode> GetNodes(TreeNode node)
    {
      List<TreeNode> list = new List<TreeNode>();
      list.Add(node);
      foreach (TreeNode node1 in node.Nodes)
      {
        list.Add(node1);
        foreach (TreeNode node2 in node1.Nodes)
        {
          list.Add(node2);
          foreach (TreeNode node3 in node2.Nodes)
          {
            list.Add(node3);
            foreach (TreeNode node4 in node3.Nodes)
            {
              list.Add(node4);
              foreach (TreeNode node5 in node4.Nodes)
              {
                list.Add(node5);
              }
            }
          }        
        }        
      }
      return list;
    }

    /// <summary>
    /// A checked box hides the data object's PreviewNode and an unchecked box shows it. Nothing
    /// happens unless Data holds ExcavationProperties.
    /// </summary>
    private void chkHideTerrain_CheckedChanged(object sender, EventArgs e)
    {
      ExcavationProperties props = (Data as ExcavationProperties);
      if (props !=null)
      {
        props.PreviewNode.Visible = !chkHideTerrain.Checked;
        torvolioPreview1.Refresh();
      }
    }

    /// <summary>
    /// Passes a user's check change to the node and all its descendants, and shows or hides both
    /// scene nodes of each tagged item to match. Parent nodes are not updated, so a category can
    /// stay checked while some of its items are unchecked.
    /// </summary>
    private void treeExcavations_AfterCheck(object sender, TreeViewEventArgs e)
    {
      if (internalStateChange)
        return;
      // The flag is set before child check states change, because each change raises AfterCheck
      // again; those nested calls return at the guard.
      internalStateChange = true;
      try
      {
        foreach (TreeNode node1 in GetNodes(e.Node))
        {
          node1.Checked = e.Node.Checked;
          ExcavationItem collection = node1.Tag as ExcavationItem;
          if (collection != null)
          {
            collection.Node.Visible = e.Node.Checked;
            collection.MainNode.Visible = e.Node.Checked;
          }
        }       
      }
      finally
      {
        internalStateChange = false;
      }
      // The preview is redrawn once, after the whole cascade.
      torvolioPreview1.Refresh();
    }

    /// <summary>
    /// Creates the controls, applies their layout and text from the resources and wires the event
    /// handlers. Layout is suspended and the numeric editors are held in BeginInit until every
    /// setting has been applied.
    /// </summary>
    private void InitializeDesignerComponents()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ExcavationPropertiesPage));
      treeExcavations = new System.Windows.Forms.TreeView();
      torvolioPreview1 = new Torvolio.Preview.TorvolioPreview();
      grpCurrentVolume = new System.Windows.Forms.GroupBox();
      numCurrentVolume = new NumericEditor();
      numCurrentExcavation = new NumericEditor();
      lbVolumeOVerall = new System.Windows.Forms.Label();
      lblExcavation = new System.Windows.Forms.Label();
      grpProjectVolume = new System.Windows.Forms.GroupBox();
      numProjectExcavation = new NumericEditor();
      lblExcavationOverall = new System.Windows.Forms.Label();
      groupBox1 = new System.Windows.Forms.GroupBox();
      chkHideTerrain = new System.Windows.Forms.CheckBox();
      grpCurrentVolume.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)numCurrentVolume).BeginInit();
      ((System.ComponentModel.ISupportInitialize)numCurrentExcavation).BeginInit();
      grpProjectVolume.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)numProjectExcavation).BeginInit();
      groupBox1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)this).BeginInit();
      SuspendLayout();
      // 
      // treeExcavations
      // 
      treeExcavations.CheckBoxes = true;
      // Keeps the clicked node highlighted when the tree loses focus.
      treeExcavations.HideSelection = false;
      resources.ApplyResources(treeExcavations, "treeExcavations");
      treeExcavations.Name = "treeExcavations";
      // Check boxes are what raise AfterCheck; NodeMouseClick drives the recolouring and the
      // volume totals.
      treeExcavations.AfterCheck += new TreeViewEventHandler(treeExcavations_AfterCheck);
      treeExcavations.NodeMouseClick += new TreeNodeMouseClickEventHandler(treeExcavations_NodeMouseClick);
      // 
      // torvolioPreview1
      // 
      torvolioPreview1.AllowTorvolioTransfer = false;
      torvolioPreview1.AllowDrop = true;
      torvolioPreview1.BackColor = Color.LightSteelBlue;
      torvolioPreview1.BackgroundBottomColor = Color.FromArgb(0, 127, 255, 127);
      torvolioPreview1.BackgroundColor = Color.FromArgb(176, 196, 222);
      torvolioPreview1.BackgroundHighColor = Color.FromArgb(0, 127, 127, 255);
      torvolioPreview1.BackgroundLowColor = Color.FromArgb(0, 0, 102, 0);
      torvolioPreview1.BackgroundMode = BackgroundMode.SolidColor;
      torvolioPreview1.BackgroundTopColor = Color.FromArgb(0, 0, 0, 102);
      torvolioPreview1.BackpicURL = "";
      torvolioPreview1.CurrentObject = null;
      torvolioPreview1.DisplayMode = DisplayMode.Shaded;
      resources.ApplyResources(torvolioPreview1, "TorvolioPreview");
      torvolioPreview1.DrawSnapGhost = true;
      torvolioPreview1.FixedLineColor = Color.Black;
      torvolioPreview1.FixedLines = false;
      torvolioPreview1.InternalLightsOn = true;
      torvolioPreview1.MaterialBasePath = "";
      torvolioPreview1.MeasurementFactor = 1d;
      torvolioPreview1.MeasurementLabel = "m";
      torvolioPreview1.MeasurementsVisible = true;
      torvolioPreview1.MenuEnabled = true;
      torvolioPreview1.Name = "TorvolioPreview";
      torvolioPreview1.ObjectBasePath = "";
      torvolioPreview1.ObjectsLightsOn = false;
      torvolioPreview1.ObjectURL = "";
      torvolioPreview1.Ortho = false;
      torvolioPreview1.PhiPsiLocked = false;
      torvolioPreview1.PickRadius = 7.5;
      torvolioPreview1.RayAntialias = Torvolio.Preview.AntialiasMode.Simple;
      torvolioPreview1.ShowFaceNormals = false;
      torvolioPreview1.ShowVertexNormals = false;
      torvolioPreview1.SnapEditing = false;
      torvolioPreview1.SnapEnabled = true;
      torvolioPreview1.SnapPointColor = Color.FromArgb(0, 127, 0, 0);
      torvolioPreview1.SnapPointHighlightColor = Color.FromArgb(0, 255, 255, 0);
      torvolioPreview1.SnapPointRadius = 16;
      torvolioPreview1.SnapPointsVisible = false;
      torvolioPreview1.SnapPointTransparency = 0.25;
      torvolioPreview1.SnapRadius = 0.3;
      torvolioPreview1.SnapsOn = SnapFlags.All;
      torvolioPreview1.TextureBasePath = "";
      torvolioPreview1.UIEnabled = true;
      torvolioPreview1.ViewLocked = false;
      torvolioPreview1.Zoom = 100d;
      // 
      // grpCurrentVolume
      // 
      grpCurrentVolume.Controls.Add(numCurrentVolume);
      grpCurrentVolume.Controls.Add(numCurrentExcavation);
      grpCurrentVolume.Controls.Add(lbVolumeOVerall);
      grpCurrentVolume.Controls.Add(lblExcavation);
      resources.ApplyResources(grpCurrentVolume, "grpCurrentVolume");
      grpCurrentVolume.Name = "grpCurrentVolume";
      grpCurrentVolume.TabStop = false;
      // 
      // numCurrentVolume
      // 
      numCurrentVolume.BackColor = Color.Transparent;
      resources.ApplyResources(numCurrentVolume, "numCurrentVolume");
      numCurrentVolume.MaxValue = 1e+10;
      numCurrentVolume.Name = "numCurrentVolume";
      numCurrentVolume.Value = 0d;
      numCurrentVolume.ValueType = NumericValueType.Volume;
      // 
      // numCurrentExcavation
      // 
      numCurrentExcavation.BackColor = Color.Transparent;
      resources.ApplyResources(numCurrentExcavation, "numCurrentExcavation");
      numCurrentExcavation.MaxValue = 1e+10;
      numCurrentExcavation.Name = "numCurrentExcavation";
      numCurrentExcavation.Value = 0d;
      numCurrentExcavation.ValueType = NumericValueType.Volume;
      // 
      // lbVolumeOVerall
      // 
      resources.ApplyResources(lbVolumeOVerall, "lbVolumeOVerall");
      lbVolumeOVerall.Name = "lbVolumeOVerall";
      // 
      // lblExcavation
      // 
      resources.ApplyResources(lblExcavation, "lblExcavation");
      lblExcavation.Name = "lblExcavation";
      // 
      // grpProjectVolume
      // 
      grpProjectVolume.Controls.Add(numProjectExcavation);
      grpProjectVolume.Controls.Add(lblExcavationOverall);
      resources.ApplyResources(grpProjectVolume, "grpProjectVolume");
      grpProjectVolume.Name = "grpProjectVolume";
      grpProjectVolume.TabStop = false;
      // 
      // numProjectExcavation
      // 
      numProjectExcavation.BackColor = Color.Transparent;
      resources.ApplyResources(numProjectExcavation, "numProjectExcavation");
      numProjectExcavation.MaxValue = 1e+10;
      numProjectExcavation.Name = "numProjectExcavation";
      numProjectExcavation.Value = 0d;
      numProjectExcavation.ValueType = NumericValueType.Volume;
      // 
      // lblExcavationOverall
      // 
      resources.ApplyResources(lblExcavationOverall, "lblExcavationOverall");
      lblExcavationOverall.Name = "lblExcavationOverall";
      // 
      // groupBox1
      // 
      groupBox1.Controls.Add(chkHideTerrain);
      // The hide-terrain check box sits in the same group as the preview it affects.
      groupBox1.Controls.Add(torvolioPreview1);
      resources.ApplyResources(groupBox1, "groupBox1");
      groupBox1.Name = "groupBox1";
      groupBox1.TabStop = false;
      // 
      // chkHideTerrain
      // 
      resources.ApplyResources(chkHideTerrain, "chkHideTerrain");
      chkHideTerrain.Name = "chkHideTerrain";
      chkHideTerrain.UseVisualStyleBackColor = true;
      chkHideTerrain.CheckedChanged += new EventHandler(chkHideTerrain_CheckedChanged);
      // 
      // ExcavationPropertiesPage
      // 
      Controls.Add(groupBox1);
      Controls.Add(grpProjectVolume);
      Controls.Add(grpCurrentVolume);
      Controls.Add(treeExcavations);
      Name = "ExcavationPropertiesPage";
      resources.ApplyResources(this, "$this");
      // Layout resumes only after all children have been added and the resources applied.
      grpCurrentVolume.ResumeLayout(false);
      grpCurrentVolume.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)numCurrentVolume).EndInit();
      ((System.ComponentModel.ISupportInitialize)numCurrentExcavation).EndInit();
      grpProjectVolume.ResumeLayout(false);
      grpProjectVolume.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)numProjectExcavation).EndInit();
      groupBox1.ResumeLayout(false);
      groupBox1.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)this).EndInit();
      ResumeLayout(false);
    }
  }
}
