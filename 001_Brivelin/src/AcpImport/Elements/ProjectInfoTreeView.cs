using System;
using System.Windows.Forms;
using System.ComponentModel;

namespace AcpImport.Elements
{
	/// <summary>
	/// Represents a Windows tree view control with check boxes that presents information about AcpProjects.
	/// </summary>
	[ToolboxItem(true)]
	internal class ProjectInfoTreeView : TreeView
	{
		#region Constructor

		/// <summary>
		/// Initializes a new instance of the ProjectInfoTreeView class.
		/// </summary>
		public ProjectInfoTreeView()
		{
			this.CheckBoxes = true;
		}

		#endregion

		#region Public properties

		/// <summary>
		/// Occurs when the checked-state of an item changed.
		/// </summary>
		[Category("AcpInfoTree"), Description("Occurs when the checked-state of an item changed.")]
		public event EventHandler ProjectInfoChanged;

		/// <summary>
		/// Gets or sets the data displayed in the tree view.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ProjectNode ProjectInfo
		{
			get
			{
				return this.projectInfo;
			}

			set
			{
				// Null only clears the nodes; the getter still returns the previous instance.
				if (value == null)
				{
					this.Nodes.Clear();
					return;
				}

				// The nodes are built first, then Chosen is applied. Because inProgress is set
				// during that step, no cascade runs and no ProjectInfoChanged is raised.
				this.projectInfo = value;
				LoadProjectInfo();
				UpdateCheckState();
			}
		}
		#endregion

		#region Protected methods

		/// <summary>
		/// Raises the AfterCheck event.
		/// </summary>
		/// <param name="e">Event data.</param>
		protected override void OnAfterCheck(TreeViewEventArgs e)
		{
			base.OnAfterCheck(e);

			// Setting Checked inside the cascade raises AfterCheck again. The flag makes those
			// nested calls return, so the cascade runs once per user action.
			if (inProgress)
			{
				return;
			}
			inProgress = true;

			// Cascade checked state:
			// Checked all direct and indirect children.
			CheckChildNodes(e.Node.Nodes, e.Node.Checked);

			// Go up the tree and allow only ischecked when a child is checked.
			// If no child is checked, a parent will be unchecked.
			CheckParent(e.Node.Parent);

			inProgress = false;
			// Runs after the flag is cleared. Every node's Checked is written to Chosen before the
			// event fires.
			UpdateProjectInfo(e);
		}

		/// <summary>
		/// Raises the ProjectInfoChanged event.
		/// </summary>
		/// <param name="e">Event data.</param>
		protected virtual void FireProjectInfoChanged(EventArgs e)
		{
			if (ProjectInfoChanged != null)
			{
				ProjectInfoChanged(this, e);
			}
		}
		#endregion

		#region Private methods

		/// <summary>
		/// Initializes the tree with the data of the project info.
		/// </summary>
		private void LoadProjectInfo()
		{
			Nodes.Clear();
			InitNode(projectInfo, Nodes);

			// Expand structure by 3 levels:
			if (Nodes.Count > 0)
			{
				// Expands only the root and its first child; sibling branches stay collapsed.
				Nodes[0].Expand();

				if (Nodes[0].FirstNode != null)
				{
					Nodes[0].FirstNode.Expand();
				}
			}
		}

		/// <summary>
		/// Updates the tree with the project info.
		/// </summary>
		private void UpdateCheckState()
		{
			inProgress = true;
			UpdateCheckStateRec(Nodes);
			inProgress = false;
		}

		/// <summary>
		/// Is called whenever the checked state of an item is changed.
		/// </summary>
		/// <param name="e">Argument that caused the event.</param>
		private void UpdateProjectInfo(TreeViewEventArgs e)
		{
			// Reset information.
			StorePanelInfo(this.Nodes);

			// Generate event.
			FireProjectInfoChanged(e);
		}

		/// <summary>
		/// Initializes an tree node recursively with the given ProjectNode.
		/// </summary>
		/// <param name="info">A ProjectNode instance.</param>
		/// <param name="nodes">A tree node collection initialized with the project info.</param>
		private static void InitNode(ProjectNode info, TreeNodeCollection nodes)
		{
			// A null info adds no node, and so no subtree.
			if (info == null)
			{
				return;
			}

			// Create a tree node for the given ProjectNode instance and add it to the given tree node collection.
			TreeNode node = new TreeNode(info.Name);
			// StorePanelInfo and UpdateCheckStateRec find the data through this Tag.
			node.Tag = info;
			nodes.Add(node);

			// For each child info instance, create a node and add it to the child collection of the given node.
			if (info.Children != null)
			{
				// Leaves have null Children, which the check above skips.
				foreach (ProjectNode pi in info.Children)
				{
					InitNode(pi, node.Nodes);
				}
			}
		}

		/// <summary>
		/// Checks whether a node below the given tree node collection is checked recursively.
		/// </summary>
		/// <param name="nodes">Nodes below this tree node Collection are checked.</param>
		/// <returns>True, if one of these children nodes is checked.</returns>
		private static bool IsChildChecked(TreeNodeCollection nodes)
		{
			foreach (TreeNode node in nodes)
			{
				if (node.Checked)
				{
					return true;
				}

				// Depth-first search that stops at the first checked node.
				if (IsChildChecked(node.Nodes))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Cascading check state algorithm. 
		/// Checked all direct and indirect children of the given node collection.
		/// </summary>
		/// <param name="nodes">The direct children of one parent node.</param>
		/// <param name="check">A value indicating the new state of the child nodes.</param>
		private static void CheckChildNodes(TreeNodeCollection nodes, bool check)
		{
			foreach (TreeNode child in nodes)
			{
				child.Checked = check;
				CheckChildNodes(child.Nodes, check);
			}
		}

		/// <summary>
		/// Performs the node checked=true algorithm.
		/// Go up the tree and allow only ischecked when a child is checked.
		/// If no child is checked, a parent will be unchecked.
		/// </summary>
		/// <param name="node">The lowest child node.</param>
		private static void CheckParent(TreeNode node)
		{
			if (node == null)
			{
				return;
			}

			// A parent's own previous state is ignored: it is checked exactly when some descendant
			// is. Unchecking the last checked story unchecks its building and the project.
			node.Checked = IsChildChecked(node.Nodes);

			if (node.Parent != null)
			{
				CheckParent(node.Parent);
			}
		}

		/// <summary>
		/// Updates the checked-state of the nodes below the given tree node colleciton recursively.
		/// </summary>
		/// <param name="nodes">Checked-state of nodes below are updated.</param>
		private static void UpdateCheckStateRec(TreeNodeCollection nodes)
		{
			foreach (TreeNode node in nodes)
			{
				// Nodes without a ProjectNode tag take their state from their descendants.
				ProjectNode info = node.Tag as ProjectNode;
				if (info != null)
				{
					node.Checked = info.Chosen;
				}
				else
				{
					node.Checked = IsChildChecked(node.Nodes);
				}
				UpdateCheckStateRec(node.Nodes);
			}
		}

		/// <summary>
		/// Transfer the information represented by the tree nodes to the update the project information.
		/// </summary>
		/// <param name="nodes">Nodes below given tree node collection are updated.</param>
		private static void StorePanelInfo(TreeNodeCollection nodes)
		{
			foreach (TreeNode node in nodes)
			{
				ProjectNode info = node.Tag as ProjectNode;
				if (info != null)
				{
					// The whole tree is written back each time, not only the changed branch.
					info.Chosen = node.Checked;
				}
				StorePanelInfo(node.Nodes);
			}
		}
		#endregion

		#region Private fields

		private ProjectNode projectInfo;
		private bool inProgress;

		#endregion
	}
}
