/*
 * Shows the scene held by a BrivelinPreview as a checkable tree and keeps the tree selection, the
 * scene selection and a property grid in step. BuildSceneTree walks the scene objects and their
 * children recursively and fills tagList with alternating tree node and scene node entries.
 * SynchronizeSelectedItems uses those pairs to carry a tree selection into the scene, and
 * SelectNodesFromScene uses them to carry a scene selection into the tree. Checking a node sets
 * the visibility of its scene node, double-clicking opens material or light dialogs, and label
 * edits rename objects through the CyObjProps instance shown in the grid. Filename must be set
 * before VisuPreview, because the setter passes it to CyObjProps.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.Public;
using Brivelin.Preview;
using Brivelin.CyCore.Graphics3D;

namespace Brivelin.PlugIns.Converter
{
	/// <summary>
	/// Zusammenfassung für SceneGraphTree.
	/// </summary>
	public class SceneGraphTree : System.Windows.Forms.UserControl, ISupportInitialize
	{
		#region private fields
		private Brivelin.Preview.BrivelinPreview visuPreview;
		/// <summary>
		/// Set between BeginInit and EndInit. While it is true, the VisuPreview setter stores the
		/// preview and clears the tree instead of building it.
		/// </summary>
		private bool isInitializing;
		private System.Windows.Forms.ImageList imageList;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Raised while the tree is built or a check is being passed on, so ObjectTreeAfterCheck
		/// ignores the AfterCheck events that setting Checked fires.
		/// </summary>
		private bool updateingTreeLock;
		/// <summary>
		/// Flat list of pairs: each even index holds a TreeNode and the next odd index holds the
		/// scene node it shows. The root node and material nodes are never added, so scene
		/// selection can never match them.
		/// </summary>
		private System.Collections.ArrayList tagList = new System.Collections.ArrayList();
		private ISceneNodeList cySelectedObjects = new SceneNodeList();
		/// <summary>
		/// Aktuelle Knoten
		/// </summary>
		private System.Collections.ArrayList tvNodesSelected = new System.Collections.ArrayList();
		/// <summary>
		/// Selection before the current change. DeselectAll paints these nodes white, and
		/// SynchronizeSelectedItems clears their scene selection when nothing is selected.
		/// </summary>
		private System.Collections.ArrayList tvNodesSelectedTmp = new System.Collections.ArrayList();
		private ArrayList tvNodesSelectedBefore = new ArrayList();
		/// <summary>
		/// Filled by Check, and replaced with an empty collection for every child that
		/// BuildRecursiveSceneTree adds.
		/// </summary>
		private StringCollection searchStr = new StringCollection();
		/// <summary>
		/// Gate for ObjectTreeAfterSelect: false until the first click on the tree, and cleared
		/// while SelectNodesFromScene rewrites the selection.
		/// </summary>
		private bool d_selectEvent;
		private System.Windows.Forms.Panel panelBottom;
		private System.Windows.Forms.PropertyGrid propertyObjProps;
		private System.Windows.Forms.Splitter splitter;
		private System.Windows.Forms.Panel panelTop;
		private System.Windows.Forms.ToolTip toolTip;
		private string d_filename;
		private System.Windows.Forms.TreeView sceneTree;
		private CyObjProps d_ObjProps;
		/// <summary>
		/// Set by each click and consumed by the next ObjectTreeAfterLabelEdit, so only one edit is
		/// applied per click.
		/// </summary>
		private bool d_actionPerformed;
		#endregion

		#region Konstruktoren/Destruktoren
		public SceneGraphTree()
		{
			// Selection handling starts disabled; ObjectTreeClick turns it on.
			this.d_selectEvent = false;
			InitializeComponent();
		}

		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// components owns the image list and the tool tip created in InitializeComponent.
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Vom Komponenten-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SceneGraphTree));
			this.imageList = new System.Windows.Forms.ImageList(this.components);
			this.panelBottom = new System.Windows.Forms.Panel();
			this.propertyObjProps = new System.Windows.Forms.PropertyGrid();
			this.splitter = new System.Windows.Forms.Splitter();
			this.panelTop = new System.Windows.Forms.Panel();
			this.sceneTree = new System.Windows.Forms.TreeView();
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.panelBottom.SuspendLayout();
			this.panelTop.SuspendLayout();
			this.SuspendLayout();
			// 
			// imageList
			// 
			this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
			this.imageList.TransparentColor = System.Drawing.Color.Transparent;
			this.imageList.Images.SetKeyName(0, "");
			this.imageList.Images.SetKeyName(1, "");
			this.imageList.Images.SetKeyName(2, "");
			this.imageList.Images.SetKeyName(3, "");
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
			this.propertyObjProps.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.PropertyObjPropsPropertyValueChanged);
			// 
			// splitter
			// 
			resources.ApplyResources(this.splitter, "splitter");
			this.splitter.Name = "splitter";
			this.splitter.TabStop = false;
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
			this.toolTip.SetToolTip(this.sceneTree, resources.GetString("sceneTree.ToolTip"));
			this.sceneTree.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.ObjectTreeAfterCheck);
			this.sceneTree.DoubleClick += new System.EventHandler(this.ObjectTreeDoubleClick);
			this.sceneTree.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.ObjectTreeAfterLabelEdit);
			this.sceneTree.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.ObjectTreeAfterSelect);
			this.sceneTree.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ObjectTreeKeyPress);
			this.sceneTree.Click += new System.EventHandler(this.ObjectTreeClick);
			// 
			// SceneGraphTree
			// 
			this.Controls.Add(this.panelTop);
			this.Controls.Add(this.splitter);
			this.Controls.Add(this.panelBottom);
			this.Name = "SceneGraphTree";
			resources.ApplyResources(this, "$this");
			this.panelBottom.ResumeLayout(false);
			this.panelTop.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region EventHandlers
		/// <summary>
		/// The events below use explicit accessors over private delegate fields. Those fields are
		/// null-checked and invoked directly: ObjectChanged from
		/// PropertyObjPropsPropertyValueChanged and SelectionChanged from SynchronizeSelectedItems.
		/// </summary>
		public delegate void ObjectChangedEvent(System.Object sender);
		public delegate void SelectionChangedFunc(Brivelin.CyVisu.Collections.ISceneNodeList nodes);
		private ObjectChangedEvent d_ObjectChanged;
		public event ObjectChangedEvent ObjectChanged
		{
			add
			{
				d_ObjectChanged += value;
			}
			remove
			{
				d_ObjectChanged -= value;
			}
		}
		private SelectionChangedFunc d_SelectionChanged;
		#endregion

		#region public properties
		/// <summary>
		/// Dateiname
		/// </summary>
		public string Filename
		{
			get
			{
				return d_filename;
			}
			set
			{
				d_filename = value;
			}
		}
		/// <summary>
		/// Szeneansicht
		/// </summary>
		public Brivelin.Preview.BrivelinPreview VisuPreview
		{
			get
			{
				return visuPreview;
			}
			set
			{
				visuPreview = value;
				// Outside initialization, a non-null preview rebuilds the tree and creates a new
				// CyObjProps from the preview and the current Filename. The grid shows that
				// instance only when it reports selected objects.
				if (!isInitializing && value != null)
				{
					this.BuildSceneTree();
					actionControl = new CyObjProps(visuPreview,d_filename);
					actionControl.ObjectNameChanged += new CyObjProps.ChangedEvent(Handle_ObjectNameChanged);
					actionControl.ObjectChanged += new CyObjProps.ChangedEvent(Handle_ObjectChanged);
    				if(actionControl.selectedObjectsCount > 0)
    				{
						this.propertyObjProps.SelectedObject = this.actionControl;
    				}
    				else
    				{
    					this.propertyObjProps.SelectedObject = null;
    				}
				}
				else
				{
					// Reached both for a null preview and during initialization, so the tree stays
					// empty until EndInit assigns the preview again.
					this.sceneTree.Nodes.Clear();
					this.tagList.Clear();
				}
			}
		}
		/// <summary>
		/// update tree after object's been renamed
		/// </summary>
		/// <param name="sender"></param>
		private void Handle_ObjectNameChanged(System.Object sender)
		{
			// A rename changes node labels, so the whole tree and tagList are rebuilt.
			BuildSceneTree();
		}
		internal CyObjProps actionControl
		{
			get
			{
				return this.d_ObjProps;
			}
			set
			{
				this.d_ObjProps = value;
			}
		}
		/// <summary>
		/// ausgewählte Knoten
		/// </summary>
		public Brivelin.CyVisu.Collections.ISceneNodeList SelectedNodes
		{
			get
			{
				return this.cySelectedObjects;
			}
		}
		/// <summary>
		/// Objekt im Baum ausgewählt
		/// </summary>
		public event SelectionChangedFunc SelectionChanged
		{
			add
			{
				d_SelectionChanged += value;
			}
			remove
			{
				d_SelectionChanged -= value;
			}
		}
		#endregion

		#region ISupportInitialize methods
		/// <summary>
		/// Indicates, that one or more properties will be initialized
		/// </summary>
		public void BeginInit()
		{
			this.isInitializing = true;
		}
		/// <summary>
		/// All values has been initialized
		/// </summary>
		public void EndInit()
		{
			// Assigning the stored preview again runs the setter with isInitializing now false, so
			// the tree is built once after all properties are set.
			this.isInitializing = false;
			if (this.visuPreview != null)
			{
				this.VisuPreview = this.visuPreview;
			}
		}
		#endregion

		#region private methods (internal From TreeHelper)
		/// <summary>
		/// ermittelt den Typ eines VisuSzenenknotens
		/// </summary>
		/// <param name="node">zu untersuchender Knoten</param>
		/// <returns></returns>
		private System.Type GetEntityType(ISceneNode node)
		{
			// The tests run in the order geometry, light, group. A node that implements several of
			// these interfaces is reported as the first that matches, and anything else yields
			// ISceneNode.
			IGeometryNode geo = node as IGeometryNode;
			ILightNode light = node as ILightNode;
			IGroupNode grp = node as IGroupNode;

			if (geo != null)
				return typeof(IGeometryNode);
			else if (light != null)
				return typeof(ILightNode);
			else if (grp != null)
				return typeof(IGroupNode);
			else
				return typeof(ISceneNode);
		}
		/// <summary>
		/// baut den Baum der 3D-Szene auf
		/// </summary>
		/// <param name="node">Grundknoten</param>
		/// <param name="treeNode">aktueller Baumknoten</param>
		private void BuildRecursiveSceneTree(ISceneNode node, TreeNode treeNode)
		{
			if (node == null)
			{
				return;
			}
			// Adds one tree node for each non-null, non-internal child and recurses into it, so
			// the depth of the tree follows the scene graph.
			for (int i = 0; i < node.ChildCount; i++)
			{
				ISceneNode child = node.GetChild(i);
				if (child == null || child.IsInternal) continue;
				
				// An unnamed child gets its index put in front of the parent's name; for example,
				// child 2 of a node named Car is labelled "(Sub # 2)Car".
				string str = node.Name;
				if (child.Name == null || child.Name==string.Empty)
				{
					str = "(Sub # "+ i.ToString() +")" + str;
				} 
				else 
				{
					str = child.Name;
				}
				TreeNode newTreeNode = treeNode.Nodes.Add(str);
				newTreeNode.Checked = true;

				//Name des Objektes vergeben
				//anhand Symbol feststellen, was für ein Szenenknotentyp
				if (this.GetEntityType(child) == typeof(ILightNode))
				{
					newTreeNode.ImageIndex = 1;
					newTreeNode.SelectedImageIndex = 1;
					newTreeNode.Tag = child;
				}
				else if (this.GetEntityType(child) == typeof(IGeometryNode))
				{
					newTreeNode.ImageIndex = 3;
					newTreeNode.SelectedImageIndex = 3;
					newTreeNode.Tag = child;
					// The resource prefix is always put in front; an empty material name falls
					// back to the prefix with the child index.
					string materialName = ResourceHelper.GetString("strMaterial") + child.Material.Name;
					if (child.Material.Name == string.Empty)
					{
						materialName = ResourceHelper.GetString("strMaterial") + i.ToString();
					}
					
					// A geometry node gets a checked child node for its material, whose Tag is the
					// IMaterial; this node is not added to tagList.
					TreeNode newMaterialTreeNode = newTreeNode.Nodes.Add(materialName);
					newMaterialTreeNode.Checked = true;
					newMaterialTreeNode.Tag = (System.Object)((IGeometryNode)child).Material;
				}
				else if (this.GetEntityType(child) == typeof(IGroupNode))
				{
					newTreeNode.ImageIndex = 0;
					newTreeNode.SelectedImageIndex = 0;
					newTreeNode.Tag = child;
				}
				else
				{
					// Image indices are 0 for group, 1 for light, 3 for geometry and -1 otherwise.
					// Nodes of other types get no Tag, but they still enter tagList.
					newTreeNode.ImageIndex = -1;
					newTreeNode.SelectedImageIndex = -1;
				}

				// Added as a pair so that tagList[k] and tagList[k+1] stay tree node and scene
				// node; every lookup steps by two and relies on this order.
				this.tagList.Add(newTreeNode);
				this.tagList.Add((System.Object)child);
				// Every listed scene node is made selectable.
				child.Selectable = true;
				this.searchStr = new StringCollection();
				BuildRecursiveSceneTree( child, newTreeNode );
			}
		}
		#endregion

		/// <summary>
		/// baut den Szenenbaum der 3D-Szene auf
		/// </summary>
		public void BuildSceneTree()
		{
			// Raising the lock first keeps the Checked = true assignments below from changing
			// visibility through ObjectTreeAfterCheck.
			this.updateingTreeLock = true;
			this.sceneTree.LabelEdit = true;
			this.sceneTree.Nodes.Clear();
			this.tagList.Clear();
			// erster Knoten ist das Szenenobjekt selber
			TreeNode root = this.sceneTree.Nodes.Add("Objects");
			root.Checked = true;
			for (int i=0; i < visuPreview.Scene.Objects.Count; i++)
			{
				if (visuPreview.Scene.Objects[i] == null || visuPreview.Scene.Objects[i].IsInternal) continue;

				string name = string.Empty;

				try 
				{
					if (visuPreview.Scene.Objects[i]==null)
					{
						name = "(Empty Object)";
					}
					else 
					{
						name = visuPreview.Scene.Objects[i].Name;
					}
					// Empty names fall back to the object index, for example "(Object # 4)".
					if (name == string.Empty) 
					{
						name = "(Object # "+ i.ToString() +")";
					}
				}
				catch (System.Exception ex)
				{
					// If reading the name fails, the error is logged and the node is still added,
					// with the name left empty.
					Brivelin.PrilaZo.Logging.Log(this,"BuildSceneTree",ex.Message,LoggingType.Fatal);
				}

				TreeNode newObjNode;
				
				lock(root.Nodes)
				{
					newObjNode = root.Nodes.Add(name);
				}
				newObjNode.Checked = true;
				if (this.GetEntityType(visuPreview.Scene.Objects[i]) == typeof(ILightNode))
				{
					newObjNode.ImageIndex  = 1;
					newObjNode.SelectedImageIndex = 1;
					newObjNode.Tag = (System.Object)visuPreview.Scene.Objects[i];
				}
				else if (this.GetEntityType( visuPreview.Scene.Objects[i]) == typeof(IGeometryNode))
				{
					newObjNode.ImageIndex  = 3;
					newObjNode.SelectedImageIndex  = 3;
					newObjNode.Tag = (System.Object)visuPreview.Scene.Objects[i];

					// At this level the material label is the plain name; only an empty name gets
					// the resource prefix plus the object index. Unlike nested material nodes,
					// this one is left unchecked.
					string materialName = visuPreview.Scene.Objects[i].Material.Name;
					if (materialName == string.Empty)
					{
						materialName = ResourceHelper.GetString("strMaterial") + i.ToString();
					}
                    
					TreeNode newMaterialNode = newObjNode.Nodes.Add(materialName);
					newMaterialNode.Tag = (System.Object)visuPreview.Scene.Objects[i].Material;
				}
				else if (this.GetEntityType( visuPreview.Scene.Objects[i]) == typeof(IGroupNode))
				{
					newObjNode.ImageIndex  = 0;
					newObjNode.SelectedImageIndex  = 0;
					newObjNode.Tag = (System.Object)visuPreview.Scene.Objects[i];
				}
				else 
				{
					newObjNode.ImageIndex  = -1;
					newObjNode.SelectedImageIndex  = -1;
				}
				this.tagList.Add(newObjNode);
				this.tagList.Add((System.Object)visuPreview.Scene.Objects[i]);
				try 
				{
					if (visuPreview.Scene.Objects[i]!=null)
					{
						visuPreview.Scene.Objects[i].Selectable = true;
					} 
				}
				catch (System.Exception ex)
				{
					Brivelin.PrilaZo.Logging.Log(this,"BuildSceneTree",ex.Message,LoggingType.Fatal);
				}
				this.BuildRecursiveSceneTree(visuPreview.Scene.Objects[i],newObjNode);
			}
			// Only the root is expanded; deeper levels stay collapsed.
			root.Expand();
			this.updateingTreeLock = false;
		}

		/// <summary>
		/// habe alle selektierten Elemente wieder weiss markiert
		/// </summary>
		private void DeselectAll()
		{
			// Recolors in two passes, old selection white and then current selection light blue,
			// so a node in both lists ends up light blue.
			foreach (TreeNode node in this.tvNodesSelectedTmp)
			{
				node.BackColor = Color.White;
			}
			foreach (TreeNode node in this.tvNodesSelected)
			{
			node.BackColor = Color.LightBlue;
			}
		}
		/// <summary>
		/// prüfe, Textteil schon vorhanden
		/// </summary>
		/// <param name="txt">zu prüfender Text</param>
		/// <returns></returns>
		private bool Check( String txt)
		{
			// Returns true and records txt the first time it is seen, and false on repeats until
			// searchStr is replaced.
			if (this.searchStr.Contains(txt))
			{
				return false;
			}
			this.searchStr.Add(txt);
			return true;
		}
		/// <summary>
		/// sets visibility of objects equal tree
		/// </summary>
		private void SynchronizeSelectedItems()
		{
			// Rebuilds cySelectedObjects from tvNodesSelected by matching the tree node of each
			// tagList pair against the selected tree nodes by FullPath, not by reference.
			this.cySelectedObjects.Clear();
			
			lock (this.tagList)
			{
				for(int i=0; i < this.tagList.Count; i+=2)
				{
					// When the tree selection is empty, scene nodes whose tree node was in the
					// previous selection are deselected.
					if (this.tvNodesSelected.Count == 0)
					{
						//alte Selektion der Szene entfernen
						foreach (TreeNode tvnoldNode in this.tvNodesSelectedTmp)
						{
							if (tvnoldNode.FullPath == ((TreeNode)this.tagList[i]).FullPath)
							{
								((ISceneNode)this.tagList[i+1]).Selected = false;
							}
						}
					}
					string tvSelectedNodePath = string.Empty;

					foreach (TreeNode tvNode in this.tvNodesSelected)
					{
						ISceneNode cyNode = (ISceneNode)this.tagList[i+1];
						// While anything is selected, the scene node of every pair is deselected
						// here; the matches are collected and selected again after the loop.
						cyNode.Selected = false;
						tvSelectedNodePath = ((TreeNode)this.tagList[i]).FullPath;
						if (tvNode.FullPath == ((TreeNode)this.tagList[i]).FullPath)
						{
							this.cySelectedObjects.Add(cyNode);
						}
					}
				}

				// After recoloring, only the collected scene nodes are marked selected, the
				// preview redraws, and SelectionChanged receives the same list instance.
				DeselectAll();
				//Preview auf die selektierten Elemente setzen
				// (many)selected nodes from Tree
				foreach (ISceneNode visuNode in this.cySelectedObjects)
				{
					visuNode.Selected = true;
				}
				this.visuPreview.Redraw();

				// Event auslösen
				if (this.d_SelectionChanged != null)
				{
					this.d_SelectionChanged(this.cySelectedObjects);
				}
			}
		}
		/// <summary>
		/// selektiert im indirekten Weg die Selektion mittels Bild
		/// </summary>
		/// <param name="nodes">alle zu selektierenden Knoten</param>
		internal void SelectNodesFromScene(Brivelin.CyVisu.Collections.ISceneNodeList nodes)
		{
			// Mirrors a scene selection into the tree. The passed list becomes cySelectedObjects
			// by reference, so later Clear calls in this control also empty the caller's list.
			this.d_selectEvent = false;
			this.cySelectedObjects = nodes;
			// The old selection is kept so that DeselectAll can paint it white.
			this.tvNodesSelectedTmp = (System.Collections.ArrayList)this.tvNodesSelected.Clone();
			this.tvNodesSelected = new System.Collections.ArrayList();
			
			// neues HighlightNode ermitteln
			if (nodes.Count > 0)
			{
				//Nodes aussuchen
				lock (this.tagList)
				{
					for (int i=0; i<nodes.Count; i++)
					{
						// Searches only the odd indices, which hold scene nodes, and takes the
						// tree node just before each one; the first match wins.
						for (int j=1; j<this.tagList.Count; j+=2 )
						{
							if (((ISceneNode)tagList[j]) == nodes[i])
							{
								TreeNode node;
								node = (TreeNode)this.tagList[j-1];
								node.EnsureVisible();
								node.BackColor = Color.LightBlue;
								this.tvNodesSelected.Add(node);
								break;
							}
						}
					}
				}
			}
			// selektierten Items einfärben
			this.DeselectAll();
			// Turns ObjectTreeAfterSelect back on, even if no click has happened yet.
			this.d_selectEvent = true;
		}

		internal void SelectNodeFromScene(Brivelin.CyVisu.Public.ISceneNode node, bool selected)
		{
			Brivelin.CyVisu.Collections.ISceneNodeList nodelist = new Brivelin.CyVisu.Collections.SceneNodeList();
			nodelist.Add(node);
			this.SelectNodesFromScene(nodelist);
			return;
		}
		internal void Redraw()
		{
			this.propertyObjProps.Refresh();
		}

		private void ObjectTreeAfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// Ignored until a click has enabled selection handling, and while no preview is set.
			if (!this.d_selectEvent || this.visuPreview == null)
			{
				return;
			}
			// The previous selection is saved for repainting, and SynchronizeSelectedItems
			// rebuilds the scene list from scratch.
			this.tvNodesSelectedTmp = (System.Collections.ArrayList)this.tvNodesSelected.Clone();
			this.cySelectedObjects.Clear();
			bool isRemoved = false;

			//shift was pressed
			if (Control.ModifierKeys == Keys.Shift && !(this.sceneTree.SelectedNode.Tag is IMaterial))
			{
				// With Shift alone, the clicked node is added.
				this.tvNodesSelected.Add(e.Node);
			}
			//shift & ctrl was pressed
			if (Control.ModifierKeys == (Keys.Shift | Keys.Control) && this.tvNodesSelected.Count > 0)
			{
				// With Shift and Control, siblings under the clicked node's parent are added from
				// the index of the first selected node up to, but not including, the clicked node;
				// the clicked node is added at the end. For example, first selected index 1 and
				// clicked index 4 add indices 1, 2 and 3.
				for (int i = ((TreeNode)this.tvNodesSelected[0]).Index; i < e.Node.Index; i++ )
				{
					if(this.tvNodesSelected.Contains(e.Node.Parent.Nodes[i]) == false)
						this.tvNodesSelected.Add(e.Node.Parent.Nodes[i]);
				}
			}
				//ctrl was pressed
			if (Control.ModifierKeys == Keys.Control)
			{
				// Control alone toggles. A node already selected is removed, and isRemoved keeps
				// it from being added back below; otherwise the node is appended. For example,
				// [A,B] with Ctrl on B gives [A], and Ctrl on C gives [A,B,C].
				if(!(this.sceneTree.SelectedNode.Tag is IMaterial))
				{
					foreach(TreeNode node in this.tvNodesSelected)
					{
						if(node == e.Node)
						{
							this.tvNodesSelected.Remove(node);
							isRemoved = true;
							break;
						}
					}
				}
			}
			//no key was pressed
			if (Control.ModifierKeys != Keys.Control && Control.ModifierKeys != Keys.Shift && Control.ModifierKeys != (Keys.Control | Keys.Shift))
			{
				// Any other modifier state, including none, starts a new single selection.
				tvNodesSelected.Clear();
			}
			//if material selected
			{
				// A material node is never selected itself; its owning geometry node is added
				// instead if it is not already present.
				if (this.sceneTree.SelectedNode.Tag is IMaterial)
				{
					bool add = false;

					foreach (TreeNode node in this.tvNodesSelected)
					{
						if (node == e.Node.Parent)
						{
							add = true;
							break;
						}
					}
					if (add==false)
					{
						this.tvNodesSelected.Add(this.sceneTree.SelectedNode.Parent);
					}
					
				}
				if(isRemoved == false && !(this.sceneTree.SelectedNode.Tag is IMaterial))
				{
					this.tvNodesSelected.Add(e.Node);
				}

				SynchronizeSelectedItems();
			}
		}

		private void ObjectTreeAfterCheck(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// Only nodes whose Tag is a scene node act, and only when the preview has a current
			// object.
			if (this.visuPreview == null) return;

			if (this.updateingTreeLock==true || this.visuPreview.CurrentObject==null || !(e.Node.Tag is ISceneNode))
				return;
            
			// Setting child.Checked below raises AfterCheck for each child, which returns early on
			// this flag. So only the clicked node's own scene node changes visibility, and the
			// children's check boxes merely follow.
			this.updateingTreeLock = true;

			// set node visibility
			((ISceneNode)e.Node.Tag).Visible = e.Node.Checked;
			foreach (TreeNode child in e.Node.Nodes)
			{
				// set child visibility
				child.Checked = e.Node.Checked;
			}

			this.visuPreview.Redraw();
			this.updateingTreeLock = false;
		}
		/// <summary>
		/// handles double click event
		/// displays child properties of dbl-clk's object
		/// </summary>
		private void ObjectTreeDoubleClick(object sender, System.EventArgs e)
		{
			if(this.sceneTree.SelectedNode == null)
				return;
            
			// The root has no parent and opens nothing.
			if(this.sceneTree.SelectedNode.Parent == null)
				return;
			
			if(this.sceneTree.SelectedNode.Tag is IMaterial)
			{
				IMaterial material = this.sceneTree.SelectedNode.Tag as IMaterial;

				// The dialog edits the material in place; on OK only the label is refreshed from
				// its name.
				MaterialHandler materialHandler = new MaterialHandler(material);
				CyListDialog dlg = new CyListDialog( DialogCreateFlags.UseTreeDialog   |
												     DialogCreateFlags.UseSimpleTree   |
													 DialogCreateFlags.UseSearchBox      );
				if (dlg.ShowDialog(this,materialHandler) == DialogResult.OK)
				{
					// update node name
					this.sceneTree.SelectedNode.Text = material.Name;
				}
			}
            if(this.sceneTree.SelectedNode.Tag is ILightNode)
			{
				ILightNode lightSource = this.sceneTree.SelectedNode.Tag as ILightNode;

				// The light's values are copied into a properties object and written back only on
				// OK, so cancelling leaves the light unchanged.
				LightSourceProperties p = new LightSourceProperties();
				p.CopyValuesFrom(lightSource);

				ISceneNode rootNode = ((ISceneNode)lightSource).Root;
				// When the light sits under another root, a clone of that root serves as the
				// preview, and PreviewIndex is the light's position among the lights extracted
				// from the root.
				if ( rootNode != null && rootNode != lightSource )
				{
					p.ExternalPreviewNode = rootNode.Clone( false, false );
					p.PreviewNode = p.ExternalPreviewNode;
					SceneNodeList lights = new SceneNodeList();
					rootNode.ExtractLights( lights );
					p.PreviewIndex = lights.IndexOf( (ISceneNode)lightSource );
				}
				
				CyListDialog dlg = new CyListDialog( DialogCreateFlags.UsePageListTypes   |
													 DialogCreateFlags.UsePageLabel       | 
													 DialogCreateFlags.UsePageNavigator    );
				if (dlg.ShowDialog(this,p) == DialogResult.OK)
				{
					// update node values
					p.CopyValuesTo(lightSource);
					// Changing Checked here raises ObjectTreeAfterCheck, which sets the light's
					// visibility from its Enabled value when the preview has a current object.
					this.sceneTree.SelectedNode.Checked = lightSource.Enabled;
					this.sceneTree.SelectedNode.Text = ((ISceneNode)lightSource).Name;
				}
			}
		}

		private void Handle_ObjectChanged(System.Object sender)
		{
			this.propertyObjProps.Refresh();
		}

		/// <summary>
		/// PropertyGrid's value has been changed
		/// </summary>
		private void PropertyObjPropsPropertyValueChanged(object s, System.Windows.Forms.PropertyValueChangedEventArgs e)
		{
			this.propertyObjProps.Refresh();
			// ObjectChanged is raised only when CyObjProps reports that an action was performed;
			// the sender passed on is the grid.
			if (this.actionControl.actionPerformed == true && this.d_ObjectChanged != null)
			{
				this.d_ObjectChanged(s);
			}
		}
		private void ObjectTreeKeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// With Control held, key character code 1 and a selected non-root node, all siblings
			// of that node become the selection.
			if (Control.ModifierKeys == Keys.Control &&e.KeyChar==(char)1 &&this.sceneTree.SelectedNode!=null &&this.sceneTree.SelectedNode.Parent!=null)
			{
				this.tvNodesSelected.Clear();
				foreach(TreeNode node in this.sceneTree.SelectedNode.Parent.Nodes)
					this.tvNodesSelected.Add(node);
				SynchronizeSelectedItems();
			}
		}
		/// <summary>
		/// enables selection handling and label editing after a click on the tree
		/// </summary>
		private void ObjectTreeClick(object sender, EventArgs e)
		{
			// d_selectEvent stays true from here on, and d_actionPerformed allows the next label
			// edit.
			this.d_selectEvent = true;
			this.d_actionPerformed = true;
		}

		private void ObjectTreeAfterLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
		{
			// Edits not preceded by a click are ignored, and the flag is consumed, so the next
			// edit needs another click.
			if (this.d_actionPerformed  == false) 
			{
				return;
			}
			this.d_actionPerformed = false;

			// Renaming the root is refused.
			if (e.Node.Parent==null)
			{
				e.CancelEdit = true;
				return;
			}
			// A null label means the edit ended without a change.
			if (e.Label == null)
			{
				return;
			}
			// 3DS Objektebene
			if (e.Node.Parent.Parent == null)
			{
				// OK - Eintragen
				this.actionControl.selectedObjectsName = e.Label;
				this.propertyObjProps.Refresh();
				return;
			}
			// Top-level object labels go through selectedObjectsName. For deeper nodes, the new
			// label is applied through SetNodePropertyDeep to each selected scene node, with that
			// node's old name, not only to the edited node.
			foreach (ISceneNode node in this.cySelectedObjects)
			{
				this.actionControl.SetNodePropertyDeep(node,node.Name,e.Label);
			}
		}
	}
}
