/*
 * Shows a preview's scene objects as a checkable tree above a property grid, and keeps tree
 * highlighting and scene-node selection in step in both directions. BuildSceneTree and the
 * recursive SceneNodeExpander fill the tree and the flat nodes list, which holds each tree node
 * followed by its scene node; every selection path looks up pairs in that list. Tree clicks go
 * through sceneTree_AfterSelect into markedNodes, and MarkNodes turns those marks into selected
 * scene nodes, redraws the preview and raises SelectionChanged. SetSelectedNodes takes a selection
 * from outside and only highlights the tree. Check boxes drive scene-node visibility, and label
 * edits and grid changes go through the ScaledObjectProperties editor.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CyCore.Graphics3D;

using Torvolio.Preview;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

using TorvolioObjectScaling;

namespace Torvolio.PlugIns.Converter
{
  public class SceneGraphTree : System.Windows.Forms.UserControl, System.ComponentModel.ISupportInitialize {
    // Felder
    private Torvolio.Preview.TorvolioPreview torvolioPreview;
    /// <summary>
    /// Flat list of pairs: an even index holds a TreeNode, and the next odd index holds the
    /// ISceneNode it shows. Each pair is added before recursing, so parents come before their
    /// children. Lookups step by two and rely on this pairing.
    /// </summary>
    private System.Collections.ArrayList nodes = new System.Collections.ArrayList();
    /// <summary>
    /// Scene nodes chosen in the tree. SelectedNodes and SelectionChanged hand out this same
    /// instance, and SetSelectedNodes replaces it with the caller's list.
    /// </summary>
    private Torvolio.CyVisu.Collections.ISceneNodeList selectedNodes = new Torvolio.CyVisu.Collections.SceneNodeList();
    /// <summary>
    /// Tree nodes currently highlighted light blue.
    /// </summary>
    private System.Collections.ArrayList markedNodes = new System.Collections.ArrayList();
    /// <summary>
    /// Previous contents of markedNodes, kept so SelectNodes can reset their background and
    /// MarkNodes can deselect their scene nodes.
    /// </summary>
    private System.Collections.ArrayList markedNodes2 = new System.Collections.ArrayList();
    private System.Collections.ArrayList selectedArrayList = new System.Collections.ArrayList();
    /// <summary>
    /// True between BeginInit and EndInit; while it is set, assigning VisuPreview clears the tree
    /// instead of building it.
    /// </summary>
    private bool bInit = false;
    private System.Windows.Forms.ImageList imageList;
    private System.ComponentModel.IContainer components;
    /// <summary>
    /// While false, sceneTree_AfterSelect returns at once. A tree click sets it true, and
    /// SetSelectedNodes holds it false while it highlights nodes.
    /// </summary>
    private bool ignoreEvents = false;
    private System.Windows.Forms.Panel panelBottom;
    private System.Windows.Forms.PropertyGrid propertyObjProps;
    private System.Windows.Forms.Splitter splitter1;
    private System.Windows.Forms.Panel panelTop;
    private System.Windows.Forms.TreeView sceneTree;
    private System.Windows.Forms.ToolTip toolTip1;

    private StringCollection addedObjects = new StringCollection();
    private string _filename;
    /// <summary>
    /// Set while the tree is built or a check change is pushed down to child tree nodes, so the
    /// AfterCheck events those steps raise return early.
    /// </summary>
    private bool isIinit = false;

    /// <summary>
    /// Editor for the loaded object, created anew each time VisuPreview is set to a preview outside
    /// an init block.
    /// </summary>
    private ScaledObjectProperties snObject = null;
    /// <summary>
    /// Set by a click on the tree; sceneTree_AfterLabelEdit acts only when it is set, and then
    /// clears it.
    /// </summary>
    private bool labelEdited = false;

    public SceneGraphTree() {
      this.ignoreEvents = false;
      this.InitializeComponent();
    }
    protected override void Dispose(bool disposing) {
      if (disposing)
        if (this.components != null)
          this.components.Dispose();
      base.Dispose(disposing);
    }

    /// <summary>
    /// Builds a checkbox tree in the top panel, a splitter, and a property grid in the bottom
    /// panel, taking layout from the control's resources. Image list slots 0, 1 and 3 are the ones
    /// the tree builders assign to group, light and geometry nodes.
    /// </summary>
    private void InitializeComponent() {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SceneGraphTree));
      this.imageList = new System.Windows.Forms.ImageList(this.components);
      this.panelBottom = new System.Windows.Forms.Panel();
      this.propertyObjProps = new System.Windows.Forms.PropertyGrid();
      this.splitter1 = new System.Windows.Forms.Splitter();
      this.panelTop = new System.Windows.Forms.Panel();
      this.sceneTree = new System.Windows.Forms.TreeView();
      this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
      this.panelBottom.SuspendLayout();
      this.panelTop.SuspendLayout();
      this.SuspendLayout();
      // 
      // imageList
      // 
      this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
      this.imageList.TransparentColor = System.Drawing.Color.Transparent;
      this.imageList.Images.SetKeyName(0, "Globus16.png");
      this.imageList.Images.SetKeyName(1, "Lights16.png");
      this.imageList.Images.SetKeyName(2, "LightsOff16.png");
      this.imageList.Images.SetKeyName(3, "flat.png");
      // 
      // panelBottom
      // 
      this.panelBottom.Controls.Add(this.propertyObjProps);
      resources.ApplyResources(this.panelBottom, "panelBottom");
      this.panelBottom.Name = "panelBottom";
      // 
      // propertyObjProps
      // 
      resources.ApplyResources(this.propertyObjProps, "propertyObjProps");
      this.propertyObjProps.LineColor = System.Drawing.SystemColors.ScrollBar;
      this.propertyObjProps.Name = "propertyObjProps";
      this.propertyObjProps.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.propertyObjProps_PropertyValueChanged);
      // 
      // splitter1
      // 
      resources.ApplyResources(this.splitter1, "splitter");
      this.splitter1.Name = "splitter";
      this.splitter1.TabStop = false;
      // 
      // panelTop
      // 
      this.panelTop.Controls.Add(this.sceneTree);
      resources.ApplyResources(this.panelTop, "panelTop");
      this.panelTop.Name = "panelTop";
      // 
      // sceneTree
      // 
      this.sceneTree.CheckBoxes = true;
      resources.ApplyResources(this.sceneTree, "sceneTree");
      this.sceneTree.ImageList = this.imageList;
      this.sceneTree.ItemHeight = 16;
      this.sceneTree.Name = "sceneTree";
      this.toolTip1.SetToolTip(this.sceneTree, resources.GetString("sceneTree.ToolTip"));
      this.sceneTree.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.sceneTree_AfterLabelEdit);
      this.sceneTree.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.sceneTree_AfterCheck);
      this.sceneTree.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.sceneTree_AfterSelect);
      this.sceneTree.Click += new EventHandler(this.Handle_treeView_Click);
      this.sceneTree.DoubleClick += new System.EventHandler(this.sceneTree_DoubleClick);
      this.sceneTree.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.sceneTree_KeyPress);
      // 
      // SceneGraphTree
      //
      this.Controls.Add(this.panelTop);
      this.Controls.Add(this.splitter1);
      this.Controls.Add(this.panelBottom);
      this.Name = "SceneGraphTree";
      resources.ApplyResources(this, "$this");
      this.panelBottom.ResumeLayout(false);
      this.panelTop.ResumeLayout(false);
      this.ResumeLayout(false);
    }

    /// <summary>
    /// Raised from the property grid when a change leaves the editor dirty.
    /// </summary>
    public event ObjectChangedEvent ObjectChanged;
    public delegate void ObjectChangedEvent(object sender);

    public string Filename {
      get {
        return _filename;
      }
      set {
        _filename = value;
      }
    }

    // ********************************************************************
    // Properties
    // ********************************************************************
    // <summary>
    // Setzt die TORVOLIO-Vorschau
    // </summary>
    public Torvolio.Preview.TorvolioPreview VisuPreview {
      get {
        return torvolioPreview;
      }
      set {
        torvolioPreview = value;
        // The tree is built only outside BeginInit/EndInit and for a non-null preview. Filename
        // must already be set, because it is passed to the new editor here.
        if (bInit == false && value != null) {
          BuildSceneTree();
          snObject = new ScaledObjectProperties(torvolioPreview, _filename);
          snObject.ObjectNameChanged += new ScaledObjectProperties.ObjectChangedHandler(snObject_ObjectNameChanged);
          snObject.ObjectChanged += new ScaledObjectProperties.ObjectChangedHandler(snObject_ObjectChanged);
          // The editor is shown only when it reports a non-zero file size; otherwise the grid is
          // emptied.
          if (snObject.FileSize > 0) {
            propertyObjProps.SelectedObject = snObject;
          } else {
            propertyObjProps.SelectedObject = null;
          }
        } else {
          // With a null preview or an init in progress, only the tree and the pair list are
          // cleared; the editor is kept.
          if (this.sceneTree != null) this.sceneTree.Nodes.Clear();
          if (this.nodes != null) this.nodes.Clear();
        }
      }
    }

    void snObject_ObjectNameChanged(object sender) {
      // A renamed object changes tree labels, so the whole tree is rebuilt.
      BuildSceneTree();
    }

    internal ScaledObjectProperties Editor {
      get {
        return snObject;
      }
      set {
        snObject = value;
      }
    }

    // <summary>
    // Gibt die selektierten Nodes wieder zurück
    // </summary>
    public Torvolio.CyVisu.Collections.ISceneNodeList SelectedNodes {
      get {
        return selectedNodes;
      }
    }
    // ********************************************************************
    // Events
    // ********************************************************************
    public delegate void SelectionChangedFunc(Torvolio.CyVisu.Collections.ISceneNodeList nodes);
    public event SelectionChangedFunc SelectionChanged;
    // ********************************************************************
    // public functions
    // ********************************************************************
    public void BeginInit() {
      // EndInit only clears the flag; the tree is not built until VisuPreview is assigned again.
      bInit = true;
    }
    public void EndInit() {
      bInit = false;
    }

    // ********************************************************************
    // internal functions
    // ********************************************************************
    Type GetNodeType(ISceneNode current) {
      // The checks run geometry, then light, then group, so a node implementing several of these
      // interfaces is reported by the first match.
      IGeometryNode geo = current as IGeometryNode;
      ILightNode light = current as ILightNode;
      IGroupNode group = current as IGroupNode;

      if ((geo as IGeometryNode) != null)
        return typeof(IGeometryNode);
      if (light != null)
        return typeof(ILightNode);
      if (group != null)
        return typeof(IGroupNode);
      return typeof(ISceneNode);
    }

    private void SceneNodeExpander(Torvolio.CyVisu.Public.ISceneNode current, System.Windows.Forms.TreeNode parentTreeNode) {
      if (current == null)
        return;

      // Every non-null, non-internal child gets a tree node under parentTreeNode, and its own
      // children are then expanded under that node.
      for (Int32 j = 0; j < current.ChildCount; j++) {
        Torvolio.CyVisu.Public.ISceneNode child = current.GetChild(j);
        if (child != null && child.IsInternal == false) {
          String sName = current.Name;
          // An unnamed child is labelled with its index followed by the parent's name; for
          // example, child 2 of "Car" becomes "(Sub # 2)Car".
          if (child.Name == null || child.Name == String.Empty) {
            sName = "(Sub # " + j.ToString() + ")" + sName;
          } else {
            sName = child.Name;
          }
          System.Windows.Forms.TreeNode tn = parentTreeNode.Nodes.Add(sName);
          // The checkbox starts from the scene node's Visible flag.
          tn.Checked = child.Visible;
          if (GetNodeType(child) == typeof(ILightNode)) {
            tn.ImageIndex = 1;
            tn.SelectedImageIndex = 1;
            tn.Tag = child;
          } else if (GetNodeType(child) == typeof(IGeometryNode)) {
            tn.ImageIndex = 3;
            tn.SelectedImageIndex = 3;
            tn.Tag = child;
            // A geometry child gets an extra tree node for its material, tagged with the IMaterial
            // so selection and double-click can tell it apart.
            String sMatName = ResourceHelper.GetString("strMaterial") + child.Material.Name;
            if (sMatName == String.Empty)
              sMatName = ResourceHelper.GetString("strMaterial") + j.ToString();
            System.Windows.Forms.TreeNode tn1 = tn.Nodes.Add(sMatName);
            tn1.Checked = child.Visible;
            tn1.Tag = child.Material;
          } else if (GetNodeType(child) == typeof(IGroupNode)) {
            tn.ImageIndex = 0;
            tn.SelectedImageIndex = 0;
            tn.Tag = child;
          } else {
            // Other node types get no image and no Tag, so sceneTree_AfterCheck ignores them.
            tn.ImageIndex = -1;
            tn.SelectedImageIndex = -1;
          }
          // The pair is appended before recursing, which keeps parents ahead of their children in
          // the list.
          this.nodes.Add(tn);
          this.nodes.Add(child);
          current.GetChild(j).Selectable = true;
          this.addedObjects = new System.Collections.Specialized.StringCollection();
          SceneNodeExpander(child, tn);
        }
      }
    }

    /// <summary>
    /// Previous marks are reset to white first and current marks are coloured second, so a node
    /// found in both lists ends up light blue.
    /// </summary>
    private void SelectNodes() {
      // 1. Alle markierten Node Markirung entfernen
      foreach (System.Windows.Forms.TreeNode tn in markedNodes2) {
        tn.BackColor = Color.White;
      }
      // 2. Alle neune Nodes markieren
      foreach (System.Windows.Forms.TreeNode tn in markedNodes) {
        tn.BackColor = Color.LightBlue;
      }
    }

    private bool AddSceneObject(String sName) {
      // Names are compared case-sensitively; a repeated name returns false and is not added again.
      if (this.addedObjects.Contains(sName)) {
        return false;
      }
      this.addedObjects.Add(sName);
      return true;
    }
    // ********************************************************************
    private void MarkNodes() {
      this.selectedNodes.Clear();

      lock (this.nodes) {
        for (int i = 0; i < nodes.Count; i += 2) {
          // Wenn wir keine selektierten Nodes mehr zu markieren haben,
          // so wird, sofern der Knoten zuvor markiert war, 
          // das Selektion-Flag von ihm entfernt
          if (markedNodes.Count == 0) {
            foreach (System.Windows.Forms.TreeNode tnTreeNode in markedNodes2) {
              // Previous marks are matched by FullPath, the chain of labels from the root down to
              // the node.
              if (tnTreeNode.FullPath == ((System.Windows.Forms.TreeNode)this.nodes[i]).FullPath) {
                ((Torvolio.CyVisu.Public.ISceneNode)this.nodes[i + 1]).Selected = false;
              }
            }
          }
          foreach (System.Windows.Forms.TreeNode tnTreeNode in markedNodes) {
            Torvolio.CyVisu.Public.ISceneNode child = (Torvolio.CyVisu.Public.ISceneNode)this.nodes[i + 1];
            // Every scene node is deselected here; the nodes that stay selected are set again
            // below, before the redraw.
            child.Selected = false;
            // If selected Node
            String sFullPath = ((System.Windows.Forms.TreeNode)this.nodes[i]).FullPath;
            // Reference comparison: a scene node is taken when its own tree node is among the
            // marks.
            if (tnTreeNode == (System.Windows.Forms.TreeNode)this.nodes[i]) {
              this.selectedNodes.Add((Torvolio.CyVisu.Public.ISceneNode)this.nodes[i + 1]);
            }

          }
        }

        this.SelectNodes();

        // Selected is set after the highlight update and before Redraw, so the preview shows it.
        foreach (Torvolio.CyVisu.Public.ISceneNode node in this.selectedNodes) {
          node.Selected = true;
        }
        torvolioPreview.Redraw();

        // Subscribers get the live selectedNodes list, not a copy.
        if (SelectionChanged != null)
          SelectionChanged(this.selectedNodes);
      }
    }
    // ********************************************************************
    void snObject_ObjectChanged(object sender) {
      this.propertyObjProps.Refresh();
    }


    // ********************************************************************
    public void BuildSceneTree() {
      // Makes AfterCheck return early while Checked is set on new nodes, so building does not
      // change scene visibility.
      this.isIinit = true;
      this.sceneTree.LabelEdit = true;

      this.sceneTree.Nodes.Clear();
      this.nodes.Clear();

      System.Windows.Forms.TreeNode tnParent = this.sceneTree.Nodes.Add("Objects");
      tnParent.Checked = true;

      for (int i = 0; i < this.torvolioPreview.Scene.Objects.Count; i++) {
        // Null and internal objects get no tree node, but i still counts them, so the numbers in
        // "(Object # i)" labels can skip values.
        if (this.torvolioPreview.Scene.Objects[i] != null && this.torvolioPreview.Scene.Objects[i].IsInternal == false) {
          String sName = String.Empty;

          System.Windows.Forms.TreeNode tn;
          try {
            if (this.torvolioPreview.Scene.Objects[i] == null) {
              sName = "(Empty Object)";
            } else {
              sName = this.torvolioPreview.Scene.Objects[i].Name;
            }
            if (sName == String.Empty) {
              // Example: an unnamed third object (i = 2) is labelled "(Object # 2)".
              sName = "(Object # " + i.ToString() + ")";
            }
          } catch (Exception e) {
            // If reading the name fails, the error is logged and the node is still added with
            // whatever name was found so far.
            Torvolio.PrilaZo.Logging.Log(this, "BuildSceneTree", e.Message, Torvolio.PrilaZo.LoggingType.Error);
          }
          lock (tnParent.Nodes) {
            tn = tnParent.Nodes.Add(sName);
          }
          tn.Checked = true;

          if (GetNodeType(this.torvolioPreview.Scene.Objects[i]) == typeof(ILightNode)) {
            tn.ImageIndex = 1;
            tn.SelectedImageIndex = 1;
            tn.Tag = this.torvolioPreview.Scene.Objects[i];
          } else if (GetNodeType(this.torvolioPreview.Scene.Objects[i]) == typeof(IGeometryNode)) {
            tn.ImageIndex = 3;
            tn.SelectedImageIndex = 3;
            tn.Tag = this.torvolioPreview.Scene.Objects[i];
            // Top-level geometry gets a material child node tagged with its IMaterial. The child
            // uses the material's own name, or strMaterial plus the object index when that name is
            // empty.
            String sMatName = ((IGeometryNode)this.torvolioPreview.Scene.Objects[i]).Material.Name;
            if (sMatName == String.Empty)
              sMatName = ResourceHelper.GetString("strMaterial") + i.ToString();

            System.Windows.Forms.TreeNode tn1 = tn.Nodes.Add(sMatName);
            tn1.Tag = this.torvolioPreview.Scene.Objects[i].Material;
          } else if (GetNodeType(this.torvolioPreview.Scene.Objects[i]) == typeof(IGroupNode)) {
            tn.ImageIndex = 0;
            tn.SelectedImageIndex = 0;
            tn.Tag = this.torvolioPreview.Scene.Objects[i];
          } else {
            tn.ImageIndex = -1;
            tn.SelectedImageIndex = -1;
          }

          // The pair is appended before SceneNodeExpander adds the object's children.
          this.nodes.Add(tn);
          this.nodes.Add(this.torvolioPreview.Scene.Objects[i]);
          try {
            this.torvolioPreview.Scene.Objects[i].Selectable = true;
          } catch (Exception e) {
            Torvolio.PrilaZo.Logging.Log(this, "BuildSceneTree", e.Message, Torvolio.PrilaZo.LoggingType.Error);
          }
          this.SceneNodeExpander(this.torvolioPreview.Scene.Objects[i], tn);
        }
      }
      // Only the root is expanded; objects stay collapsed until opened, or revealed by
      // EnsureVisible.
      tnParent.Expand();
      this.isIinit = false;
    }

    // ********************************************************************
    internal void SetSelectedNodes(Torvolio.CyVisu.Collections.ISceneNodeList nodes) {
      // Abonnieren von Ereigniss verhindern
      // so dass bei markierung von Nodes im Preview
      // nicht neu markiert wird
      this.ignoreEvents = false;
      // The caller's list instance is kept, not copied, and MarkNodes later clears and refills it.
      this.selectedNodes = nodes;
      // Old marks move to markedNodes2 so SelectNodes can reset their colour.
      this.markedNodes2 = (System.Collections.ArrayList)this.markedNodes.Clone();
      this.markedNodes = new System.Collections.ArrayList();

      if (nodes.Count > 0) {
        lock (this.nodes) {
          for (int i = 0; i < nodes.Count; i++) {
            // Scene nodes sit at odd indices, and the matching tree node is the one just before
            // each. The first match wins.
            for (int j = 1; j < this.nodes.Count; j += 2) {
              if ((Torvolio.CyVisu.Public.ISceneNode)this.nodes[j] == nodes[i]) {
                System.Windows.Forms.TreeNode tn = ((System.Windows.Forms.TreeNode)this.nodes[j - 1]);
                // Scrolls the tree so the match is visible, then highlights it.
                tn.EnsureVisible();
                tn.BackColor = Color.LightBlue;
                this.markedNodes.Add(tn);
                break;
              }
            }
          }
        }
      }
      // Only the highlighting changes here. MarkNodes is not called, so no Selected flag changes,
      // no redraw happens and SelectionChanged is not raised.
      this.SelectNodes();
      // ignoreEvents stays false while highlighting, so any AfterSelect raised meanwhile returns
      // early. It is set true again so later tree clicks are handled.
      this.ignoreEvents = true;
    }

    // ********************************************************************
    internal void SelectNode(Torvolio.CyVisu.Public.ISceneNode node, bool setReferences) {
      // Wraps the one node in a new list and routes it through SetSelectedNodes.
      Torvolio.CyVisu.Collections.ISceneNodeList nodes = new Torvolio.CyVisu.Collections.SceneNodeList();
      nodes.Add(node);
      SetSelectedNodes(nodes);
    }

    // ********************************************************************
    internal void RefreshPropertyGrid() {
      this.propertyObjProps.Refresh();
    }

    // ********************************************************************
    // eventhandling
    // ********************************************************************
    private void sceneTree_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e) {
      // Ignored until a tree click has set ignoreEvents, and whenever no preview is attached.
      if (this.ignoreEvents == false || this.torvolioPreview == null)
        return;

      this.markedNodes2 = (System.Collections.ArrayList)this.markedNodes.Clone();
      this.selectedNodes.Clear();
      bool taken = false;
      // Dieses Event kommt auch dann nach dem MouseDown Event
      // welches im Preview abgefangen wird.
      if (System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift && !(this.sceneTree.SelectedNode.Tag is IMaterial)) {
        this.markedNodes.Add(e.Node);
      }
      if (System.Windows.Forms.Control.ModifierKeys == (System.Windows.Forms.Keys.Shift | System.Windows.Forms.Keys.Control) && this.markedNodes.Count > 0) {
        // Example: with the first mark at sibling index 2 and the clicked node at index 5,
        // siblings 2, 3 and 4 are added here, and the clicked node itself is added below.
        for (int i = ((System.Windows.Forms.TreeNode)this.markedNodes[0]).Index; i < e.Node.Index; i++) {
          if (!this.markedNodes.Contains(e.Node.Parent.Nodes[i])) {
            this.markedNodes.Add(e.Node.Parent.Nodes[i]);
          }
        }
      }
      if (System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Control) {
        if (!(this.sceneTree.SelectedNode.Tag is IMaterial)) {
          foreach (System.Windows.Forms.TreeNode tn in markedNodes) {
            if (tn == e.Node) {
              this.markedNodes.Remove(tn);
              // taken stops the clicked node from being added again further down, so Ctrl-clicking
              // a marked node unmarks it.
              taken = true;
              break;
            }
          }
        }
      }
      // Any other modifier combination, including none, starts a fresh selection.
      if (System.Windows.Forms.Control.ModifierKeys != System.Windows.Forms.Keys.Control
        && System.Windows.Forms.Control.ModifierKeys != System.Windows.Forms.Keys.Shift
        && System.Windows.Forms.Control.ModifierKeys != (System.Windows.Forms.Keys.Shift | System.Windows.Forms.Keys.Control)) {
        this.markedNodes.Clear();
      }
      // update block
      if (this.sceneTree.SelectedNode.Tag is IMaterial) {
        bool setNode = false;
        foreach (System.Windows.Forms.TreeNode tn in this.markedNodes) {
          if (tn == e.Node.Parent) {
            setNode = true;
            break;
          }
        }
        if (!setNode) this.markedNodes.Add(this.sceneTree.SelectedNode.Parent);
      }
      if (!taken && !(this.sceneTree.SelectedNode.Tag is IMaterial)) {
        this.markedNodes.Add(e.Node);
      }

      this.MarkNodes();
    }

    /// <summary>
    /// Pushes a checkbox change to the tagged scene node's Visible flag and copies the check state
    /// to the direct child tree nodes. isIinit is set meanwhile, so the AfterCheck events raised by
    /// those children return early and leave their own scene nodes unchanged.
    /// </summary>
    private void sceneTree_AfterCheck(object sender, System.Windows.Forms.TreeViewEventArgs e) {
      if (this.torvolioPreview == null)
        return;
      if (this.isIinit == true)
        return;
      // Nothing changes unless the preview has a current object.
      if (this.torvolioPreview.CurrentObject == null)
        return;
      // Nodes whose Tag is not an ISceneNode, such as the untagged root, are skipped.
      if ((e.Node.Tag as ISceneNode) == null)
        return;
      isIinit = true;
      ((ISceneNode)e.Node.Tag).Visible = e.Node.Checked;
      foreach (System.Windows.Forms.TreeNode tn in e.Node.Nodes) {
        tn.Checked = e.Node.Checked;
      }
      torvolioPreview.Redraw();
      isIinit = false;

    }

    private void sceneTree_DoubleClick(object sender, System.EventArgs e) {
      if (this.sceneTree.SelectedNode == null)
        return;
      // The root node has no parent and is never edited.
      if (this.sceneTree.SelectedNode.Parent == null)
        return;

      if (this.sceneTree.SelectedNode.Tag is IMaterial) {
        IMaterial mat = (this.sceneTree.SelectedNode.Tag as IMaterial);
        // A material node opens a modal list dialog over a MaterialHandler; on OK, the label takes
        // the material's name, which the dialog may have changed.
        MaterialHandler matHandler = new MaterialHandler(mat);

        CyListDialog dlg = new CyListDialog(
          DialogCreateFlags.Mixed |
          DialogCreateFlags.Modal |
          DialogCreateFlags.OKRemainsOpen |
          DialogCreateFlags.DeleteButton |
          DialogCreateFlags.ClearListButton |
          DialogCreateFlags.AutoAdd);

        if (dlg.ShowDialog(this, matHandler) == DialogResult.OK) {
          this.sceneTree.SelectedNode.Text = mat.Name;
        }
      }
      if (this.sceneTree.SelectedNode.Tag is ILightNode) {
        ILightNode node = (this.sceneTree.SelectedNode.Tag as ILightNode);
        LightSourceProperties lprops = new LightSourceProperties();
        lprops.CopyValuesFrom(node);

        // When the light sits inside a larger hierarchy, the dialog previews it on a clone of the
        // root. PreviewIndex gives the light's position among the lights extracted from that root.
        ISceneNode root = ((ISceneNode)node).Root;
        if (root != null && root != node) {
          lprops.ExternalPreviewNode = root.Clone(false, false);
          lprops.PreviewNode = lprops.ExternalPreviewNode;

          SceneNodeList lightList = new SceneNodeList();
          root.ExtractLights(lightList);

          lprops.PreviewIndex = lightList.IndexOf(node);
        }
        CyListDialog dlg = new CyListDialog(
          DialogCreateFlags.Mixed |
          DialogCreateFlags.Modal |
          DialogCreateFlags.OKRemainsOpen);
        if (dlg.ShowDialog(this, lprops) == DialogResult.OK) {
          // Values are written back only on OK; the checkbox then mirrors Enabled, and the label
          // mirrors the node name.
          lprops.CopyValuesTo(node);

          this.sceneTree.SelectedNode.Checked = node.Enabled;
          this.sceneTree.SelectedNode.Text = ((ISceneNode)node).Name;
        }
      }
    }

    private void propertyObjProps_PropertyValueChanged(object sender, System.Windows.Forms.PropertyValueChangedEventArgs e) {
      this.propertyObjProps.Refresh();
      // ObjectChanged is raised only when the edit left the editor dirty.
      if (snObject.IsDirty == true && ObjectChanged != null)
        ObjectChanged(sender);
    }

    private void sceneTree_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e) {
      // Control with KeyChar 0x01, the character Ctrl+A produces, marks every sibling of the
      // selected node. The selected node must not be the root.
      if (System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Control
        && e.KeyChar == 0x01 && this.sceneTree.SelectedNode != null && this.sceneTree.SelectedNode.Parent != null) {
        this.markedNodes2 = (System.Collections.ArrayList)this.markedNodes.Clone();
        this.markedNodes.Clear();
        foreach (System.Windows.Forms.TreeNode tn in this.sceneTree.SelectedNode.Parent.Nodes) {
          this.markedNodes.Add(tn);
        }
        this.MarkNodes();
      }
    }
    private void Handle_treeView_Click(object sender, EventArgs e) {
      // A click on the tree turns on both AfterSelect handling and label editing.
      this.ignoreEvents = true;
      this.labelEdited = true;
    }

    #region Label manipulation
    /// <summary>
    /// Only edits started after a tree click are applied, and the root cannot be renamed. A null
    /// Label means the edit was cancelled or left unchanged. A node directly under the root renames
    /// the object through the editor; deeper nodes rename every selected scene node through
    /// RenameNodes, using its current name.
    /// </summary>
    private void sceneTree_AfterLabelEdit(object sender, NodeLabelEditEventArgs e) {
      if (this.labelEdited == false)
        return;
      this.labelEdited = false;
      if (e.Node.Parent == null) {
        e.CancelEdit = true;
        return;
      }
      if (e.Label == null)
        return;
      if (e.Node.Parent.Parent == null) {
        this.snObject.ObjectName = e.Label;
        this.propertyObjProps.Refresh();
        return;
      }
      foreach (ISceneNode node in this.selectedNodes) {
        this.snObject.RenameNodes(node, node.Name, e.Label);
      }
    }
    #endregion
  }
}
