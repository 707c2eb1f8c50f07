using System;
using Torvolio.CyCatalog;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using CySolid = Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// User control to select/change the area type of a room. The following properties can be modified:<br/>
	/// <see cref="Entry">Entry</see>: The currently selected area type as a path to the AEC table.<br/>
	/// In addition it supports the <see cref="EntryChanged">EntryChanged</see> event which is fired
	/// after the user changed the area type.<br/>
	/// </summary>
	[System.ComponentModel.DefaultEvent ("EntryChanged")]
	[System.ComponentModel.ToolboxItem (true)]
	public class RoomAreaTypeSelector : System.Windows.Forms.UserControl, System.ComponentModel.ISupportInitialize
	{
		///////////////////////////////////////////////////////////////
		// AreaTypeSelector Initialization/Dispose

		/// <summary>
		/// The area type entry path the user has selected.<br/>
		/// </summary>
		private string entryPath;

		private System.Windows.Forms.TreeView treeView;

		private System.Windows.Forms.TreeNode selectedNode;

		private Infragistics.Win.Misc.UltraDropDownButton dropDownButton;

		private Infragistics.Win.Misc.UltraPopupControlContainer popupContainer;

		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Initializes a new instance of the <see cref="RoomAreaTypeSelector"/> class.
		/// </summary>
		public RoomAreaTypeSelector()
		{
			// The designer creates the button and popup container, so they must exist before the
			// tree view is wired to them below.
			InitializeComponent();

			// The tree view is created in code rather than by the designer and becomes the popup's
			// content. Its nodes are filled later in EndInit, not here.
			treeView = new System.Windows.Forms.TreeView ();
			treeView.Width = 350;

			// A double-click closes the popup. The selection itself is already applied on
			// MouseDown.
			treeView.DoubleClick += new System.EventHandler (
				aeTreeView_DoubleClick);
			treeView.KeyDown +=new System.Windows.Forms.KeyEventHandler(aeTreeView_KeyDown );
			treeView.MouseDown +=new System.Windows.Forms.MouseEventHandler(aeTreeView_MouseDown );

			// Order matters: the container needs its PopupControl before the button is given the
			// container as its popup item.
			popupContainer.PopupControl = treeView;
			dropDownButton.PopupItem = popupContainer;
		}

		/// <summary>
		/// See <see cref="System.Windows.Forms.UserControl.Dispose">UserControl.Dispose</see>
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing && ( components != null ) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// See <see cref="System.ComponentModel.ISupportInitialize.BeginInit">ISupportInitialize.BeginInit</see>
		/// </summary>
		public void BeginInit ()
		{
		}

		/// <summary>
		/// See <see cref="System.ComponentModel.ISupportInitialize.EndInit">ISupportInitialize.EndInit</see>
		/// </summary>
		public void EndInit ()
		{
			// The tree is built from AECManager.AecTables at this point. If the tables are not
			// loaded yet, the popup stays empty.
			InitTreeView ();
		}

		///////////////////////////////////////////////////////////////
		// AreaTypeSelector Interface

		/// <summary>
		/// Occurs when the user selected another entry and the property 'Entry' has changed.<br/>
		/// </summary>
		[System.ComponentModel.Description ("Occurs when the user selected another entry and the property 'Entry' has changed.")]
		public event System.EventHandler EntryChanged;

		/// <summary>
		/// Represents the room's area type as a path to the AEC table.<br/>
		/// Read: Returns the area type entry path.<br/>
		/// Write: Sets the area type entry path. No events are fired.<br/>
		/// </summary>
		[System.ComponentModel.Browsable (false)]
		[System.ComponentModel.DesignerSerializationVisibility (System.ComponentModel.DesignerSerializationVisibility.Hidden)]
		public string Entry
		{
			get
			{
				return entryPath;
			}
			set
			{
				// Setting null keeps the previous button text. A path that is not found in the
				// tables also leaves the text unchanged. The node picked before is forgotten, so
				// the next popup highlights the node of the new entry.
				entryPath = value;
				selectedNode = null;
				if ((entryPath != null))
				{
					UpdateDropDownButtonText ();
				}
			}
		}

		///////////////////////////////////////////////////////////////
		// AreaTypeSelector Event Handling

		private void BeforeDropDownHandler (
			object sender,
			System.ComponentModel.CancelEventArgs e)
		{
			if ( treeView.Nodes.Count < 1 )
			{
				return;
			}
			// The height is sized for the first root node's children plus three spare rows. For
			// example, with an ItemHeight of 16 and 5 children the height is 16 * 8 + 4 = 132.
			int num = 3; // I don't like to see scroll bars, so add three entries to the height
			System.Windows.Forms.TreeNode treeNode = treeView.Nodes[0];
			// Only the first root's children are counted. The other roots and the grandchildren
			// are not included in the height.
			if ( treeNode != null )
			{
				num += treeNode.Nodes.Count;
			}
			treeView.Height = ( treeView.ItemHeight * num ) + 4;
		}

		private void AfterDropDownHandler (
			object sender,
			System.EventArgs e)
		{
			if ( treeView.Nodes.Count < 1 )
			{
				return;
			}
			System.Windows.Forms.TreeNode treeNode = treeView.Nodes[0];
			if ( !treeNode.IsExpanded )
			{
				treeNode.Expand ();
			}

			// The node picked in this session takes precedence. Only when none exists is the node
			// matching entryPath searched for.
			if ( selectedNode != null )
			{
				treeView.SelectedNode = selectedNode;
			}
			else
			{
				if ( entryPath != null )
				{
					treeNode = FindTreeNode ( treeView.Nodes, entryPath );
					if ( treeNode != null )
					{
						treeView.SelectedNode = treeNode;
					}
				}
			}

			// prevent another selection because of a click outside the control
			if ( !treeView.Focused )
			{
				// Focusing the tree keeps a click outside the control from changing the selection.
				treeView.Focus ();
			}
		}

		private void aeTreeView_DoubleClick (
			object sender,
			System.EventArgs e )
		{
			popupContainer.Close ();
		}

		private void aeTreeView_MouseDown (
			object sender,
			System.Windows.Forms.MouseEventArgs e )
		{
			// The selection is applied on mouse down, so a single click both selects and closes
			// the popup. A click on empty space does nothing.
			System.Windows.Forms.TreeNode treeNode = treeView.GetNodeAt ( e.Location );
			if ( treeNode != null )
			{
				treeView.SelectedNode = treeNode;
				ApplyAreaType ();
			}
		}

		private void aeTreeView_KeyDown (
			object sender,
			System.Windows.Forms.KeyEventArgs e )
		{
			if ( e.KeyCode == System.Windows.Forms.Keys.Escape )
			{
				popupContainer.Close ();
			}
		}

		/// <summary>
		/// Invokes the <see cref="EntryChanged">EntryChanged</see> event.<br/>
		/// </summary>
		protected virtual void FireEntryChanged ( System.EventArgs e )
		{
			if ( EntryChanged != null )
			{
				EntryChanged ( this, e );
			}
		}

		/// <summary>
		/// Initializes the content of the drop down tree view.<br/>
		/// </summary>
		private void InitTreeView ()
		{
			// This method is called in EndInit() which is invoked within InitializeComponent().
			// At this time the treeView Nodes-collection is already created, but is does not
			// contain any item. The nodes must be added before this user control is added to a
			// parent control. This can be done by deserialization or programmatically.

			if ( ( treeView == null ) || AECManager.AecTables == null )
			{
				return;
			}

			treeView.Nodes.Clear ();
			System.Windows.Forms.TreeNode residentialRootNode = null;
			System.Windows.Forms.TreeNode officeRootNode = null;
			System.Windows.Forms.TreeNode otherRootNode = null;

			// In table T1, groups "1", "8" and "9" become the residential, office and other roots.
			// Each root is added only when its category has both AreaTypeName and AreaTypeToken.
			CyConfigCategory t1 = AECManager.AecTables.Categories["DIN277-2:T1"];
			if ( t1 != null )
			{
				// residential
				CyConfigCategory n = t1.Categories["1"];
				if ( n != null )
				{
					residentialRootNode = CreateTreeNode ( n );
				}
				if ( residentialRootNode != null )
				{
					treeView.Nodes.Add ( residentialRootNode );
				}
				// office
				n = t1.Categories["8"];
				if ( n != null )
				{
					officeRootNode = CreateTreeNode ( n );
				}
				if ( officeRootNode != null )
				{
					treeView.Nodes.Add ( officeRootNode );
				}
				// other
				n = t1.Categories["9"];
				if ( n != null )
				{
					otherRootNode = CreateTreeNode ( n );
				}
				if ( otherRootNode != null )
				{
					treeView.Nodes.Add ( otherRootNode );
				}
			}

			CyConfigCategory t2 = AECManager.AecTables.Categories["DIN277-2:T2"];
			if ( t2 != null )
			{
				// T2 groups "1" through "7" all hang under the residential root. FillTreeNode
				// skips any group whose root or category is missing.
				FillTreeNode ( residentialRootNode, t2.Categories["1"] );
				FillTreeNode ( residentialRootNode, t2.Categories["2"] );
				FillTreeNode ( residentialRootNode, t2.Categories["3"] );
				FillTreeNode ( residentialRootNode, t2.Categories["4"] );
				FillTreeNode ( residentialRootNode, t2.Categories["5"] );
				FillTreeNode ( residentialRootNode, t2.Categories["6"] );
				FillTreeNode ( residentialRootNode, t2.Categories["7"] );
				FillTreeNode ( officeRootNode, t2.Categories["8"] );
				FillTreeNode ( otherRootNode, t2.Categories["9"] );
			}

			if ( residentialRootNode != null )
			{
				residentialRootNode.Expand ();
			}
		}

		private void FillTreeNode (
			System.Windows.Forms.TreeNode root,
			CyConfigCategory cat )
		{
			// Each category becomes a group node with a null Tag, and only its direct children
			// carry their FullPath as Tag. Only those leaves can be selected.
			if ( (root == null) || (cat == null))
			{
				return;
			}
			CyConfigOption o = cat.Options["LocalizedName"];
			// A category without a LocalizedName is skipped together with all of its children.
			if ( o == null )
			{
				return;
			}
			
			System.Windows.Forms.TreeNode treeNode = CreateTreeNode (
				string.Format ("{0} {1}", cat.ItemName, o.Value as string),
				null );

			if ( treeNode == null )
			{
				return;
			}
			
			root.Nodes.Add ( treeNode );

			foreach ( CyConfigCategory c in cat.Categories )
			{
				o = c.Options["LocalizedName"];
				if ( o != null )
				{
					System.Windows.Forms.TreeNode t = CreateTreeNode (
						string.Format ( "{0} {1}", c.ItemName, o.Value as string),
						c.FullPath );
					if ( t != null )
					{
						treeNode.Nodes.Add ( t );
					}
				}
			}
		}

		private void ApplyAreaType ()
		{
			if ( treeView.SelectedNode != null )
			{
				// Re-selecting the current node does nothing, so no duplicate EntryChanged is
				// fired.
				if ( treeView.SelectedNode == selectedNode )
				{
					return;
				}

				string tag = treeView.SelectedNode.Tag as string;
				// Group nodes have no string Tag. Clicking them neither closes the popup nor
				// changes the entry.
				if ( tag != null )
				{
					entryPath = tag;
					// The button shows the node's Name, which matches the "ItemName LocalizedName"
					// text built in FillTreeNode.
					dropDownButton.Text = treeView.SelectedNode.Name;
					selectedNode = treeView.SelectedNode;
					popupContainer.Close ();
					// EntryChanged is raised with null event args.
					FireEntryChanged ( null);
				}
			}
		}

		private System.Windows.Forms.TreeNode CreateTreeNode ( CyConfigCategory rt )
		{
			if ( rt == null )
			{
				return null;
			}
			CyConfigOption typeName = rt.Options["AreaTypeName"];
			CyConfigOption typeToken = rt.Options["AreaTypeToken"];
			if ( (typeName == null) || ( typeToken == null))
			{
				return null;
			}
			// For root nodes the label is "name (token)". Their Tag is null, so they can never
			// become the entry.
			string s = string.Format("{0} ({1})", typeName.Value, typeToken.Value );
			return new System.Windows.Forms.TreeNode (s)
			{ Name = s, Tag = null };
		}

		private System.Windows.Forms.TreeNode CreateTreeNode (
			string name,
			object tag)
		{
			return new System.Windows.Forms.TreeNode (name) { Name = name, Tag = tag };
		}

		private System.Windows.Forms.TreeNode FindTreeNode (
			System.Windows.Forms.TreeNodeCollection parent,
			string key)
		{
			if ( ( parent == null) || (parent.Count == 0) || (key == null) )
			{
				return null;
			}

			foreach ( System.Windows.Forms.TreeNode treeNode in parent )
			{
				// Children are searched before their parent (depth-first). The first match wins,
				// and the comparison ignores case.
				System.Windows.Forms.TreeNode t = FindTreeNode ( treeNode.Nodes, key );
				if ( t != null )
				{
					return t;
				}
				if ( treeNode.Tag != null )
				{
					string s = treeNode.Tag as string;
					if ( s != null )
					{
						if ( string.Compare ( s, key, true /*ignoreCase*/ ) == 0 )
						{
							return treeNode;
						}
					}
				}
			}
			return null;
		}

		private void UpdateDropDownButtonText ()
		{
			if ( (dropDownButton == null) || (AECManager.AecTables == null))
			{
				return;
			}

			// get node name
			CyConfigCategory n = AECManager.AecTables.FindCategory ( entryPath );
			if ( n != null )
			{
				CyConfigOption o = n.Options["LocalizedName"];
				if (( o != null ) && (o.Value != null ) )
				{
					dropDownButton.Text = string.Format ("{0} {1}", n.ItemName, o.Value as string);
				}
			}
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoomAreaTypeSelector));
			this.dropDownButton = new Infragistics.Win.Misc.UltraDropDownButton();
			this.popupContainer = new Infragistics.Win.Misc.UltraPopupControlContainer(this.components);
			this.SuspendLayout();
			// 
			// dropDownButton
			// 
			resources.ApplyResources(this.dropDownButton, "dropDownButton");
			this.dropDownButton.Name = "dropDownButton";
			this.dropDownButton.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly;
			// 
			// popupContainer
			// 
			this.popupContainer.Opening += new System.ComponentModel.CancelEventHandler(this.BeforeDropDownHandler);
			this.popupContainer.Opened += new System.EventHandler(this.AfterDropDownHandler);
			// 
			// AreaTypeSelector
			// 
			this.Controls.Add(this.dropDownButton);
			this.Name = "RoomAreaTypeSelector";
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);

		}
		#endregion
	}
}
