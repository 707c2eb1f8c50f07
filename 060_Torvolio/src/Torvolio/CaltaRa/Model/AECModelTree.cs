using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Collections;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Tree of the building model of a document: its buildings with their storeys. With check boxes
	/// the user chooses model nodes; ticking a building ticks its storeys, and a building is ticked
	/// while any of its storeys is.
	/// </summary>
	public class AECModelTree : TreeView
	{
		private Document document;
		private bool noChangeHandling;

		/// <summary>
		/// Raised when the user changed the ticked nodes.
		/// </summary>
		public event EventHandler CheckedItemsChanged;

		/// <summary>
		/// The document whose model is shown; setting it rebuilds the tree.
		/// </summary>
		public Document Document
		{
			get { return document; }
			set
			{
				document = value;
				UpdateTree();
			}
		}

		/// <summary>
		/// The ticked model nodes (buildings and storeys). Setting ticks exactly the nodes the list
		/// holds; null ticks none.
		/// </summary>
		public AECModelNodeList CheckedItems
		{
			get
			{
				AECModelNodeList list = new AECModelNodeList();
				CollectChecked(Nodes, list);
				return list;
			}
			set
			{
				noChangeHandling = true;
				SetChecked(Nodes, value);
				noChangeHandling = false;
			}
		}

		/// <summary>
		/// Rebuilds the nodes from the document's model and keeps the ticks of the nodes that are
		/// still there.
		/// </summary>
		public void UpdateTree()
		{
			AECModelNodeList checkedItems = CheckedItems;
			BeginUpdate();
			Nodes.Clear();
			BEnvironment environment = document != null ? AECManager.GetEnvironment(document) : null;
			if (environment != null)
			{
				foreach (BBuilding building in environment.Buildings)
				{
					TreeNode buildingNode = new TreeNode(building.DialogTitle) { Tag = building };
					foreach (BStory story in building.Stories)
					{
						buildingNode.Nodes.Add(new TreeNode(story.DialogTitle) { Tag = story });
					}
					Nodes.Add(buildingNode);
				}
			}
			CheckedItems = checkedItems;
			ExpandAll();
			EndUpdate();
		}

		protected override void OnAfterCheck(TreeViewEventArgs e)
		{
			base.OnAfterCheck(e);
			if (noChangeHandling)
				return;

			noChangeHandling = true;
			foreach (TreeNode child in e.Node.Nodes)
				child.Checked = e.Node.Checked;
			if (e.Node.Parent != null)
			{
				bool anyChecked = false;
				foreach (TreeNode sibling in e.Node.Parent.Nodes)
					anyChecked |= sibling.Checked;
				e.Node.Parent.Checked = anyChecked;
			}
			noChangeHandling = false;

			if (CheckedItemsChanged != null)
				CheckedItemsChanged(this, EventArgs.Empty);
		}

		private static void CollectChecked(TreeNodeCollection nodes, AECModelNodeList list)
		{
			foreach (TreeNode node in nodes)
			{
				IAECModelNode modelNode = node.Tag as IAECModelNode;
				if (node.Checked && modelNode != null)
					list.Add(modelNode);
				CollectChecked(node.Nodes, list);
			}
		}

		private static void SetChecked(TreeNodeCollection nodes, AECModelNodeList list)
		{
			foreach (TreeNode node in nodes)
			{
				IAECModelNode modelNode = node.Tag as IAECModelNode;
				node.Checked = list != null && modelNode != null && list.Contains(modelNode);
				SetChecked(node.Nodes, list);
			}
		}
	}
}
