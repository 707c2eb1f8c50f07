using System;
using System.Globalization;
using System.Windows.Forms;

namespace Torvolio.CyNcStruct
{
	/// <summary>
	/// Shows an NC tree in a TreeView: one tree node per NC node (name and type), optionally with
	/// its parameters, movements, attributes and solids as sub entries.
	/// </summary>
	internal class NcTreeView
	{
		private readonly TreeView mTreeView;
		private readonly NcTree mNcTree;

		public bool withParameter;
		public bool withMovements;
		public bool withAttributs;
		public bool withSolids;
		/// <summary>
		/// Shows the type number (machine number of machining nodes) in the node text.
		/// </summary>
		public bool withMachineNumber;
		/// <summary>
		/// Shows the depth of the node in the tree in the node text.
		/// </summary>
		public bool withLayerNumber;
		/// <summary>
		/// Also shows the nodes that are cut out of their parent (joints and machinings).
		/// </summary>
		public bool withJoints = true;
		/// <summary>
		/// Shows the root node itself instead of starting with its sub nodes.
		/// </summary>
		public bool withRootNode = true;

		public NcTreeView(TreeView treeView, NcTree ncTree)
		{
			mTreeView = treeView;
			mNcTree = ncTree;
		}

		public void FillTreeView()
		{
			mTreeView.BeginUpdate();
			try
			{
				mTreeView.Nodes.Clear();
				if (mNcTree == null || mNcTree.Root == null)
				{
					return;
				}
				if (withRootNode)
				{
					mTreeView.Nodes.Add(CreateNode(mNcTree.Root, 0));
				}
				else
				{
					foreach (NcBaseObj client in mNcTree.Root.Clients)
					{
						NcNode node = client as NcNode;
						if (node != null && Show(node))
						{
							mTreeView.Nodes.Add(CreateNode(node, 1));
						}
					}
				}
			}
			finally
			{
				mTreeView.EndUpdate();
			}
		}

		private bool Show(NcNode node)
		{
			return withJoints || node.BooleanOperation != eBooleanOperation.eDifference;
		}

		private TreeNode CreateNode(NcNode node, int layer)
		{
			string nodeText = node.Name;
			if (withMachineNumber)
			{
				nodeText += " [" + node.Typ.ToString(CultureInfo.InvariantCulture) + "]";
			}
			if (withLayerNumber)
			{
				nodeText += " (" + layer.ToString(CultureInfo.InvariantCulture) + ")";
			}
			TreeNode treeNode = new TreeNode(nodeText);
			treeNode.Tag = node;
			if (withParameter)
			{
				AddParameters(treeNode, node);
			}
			if (withMovements && node.Movements.Count > 0)
			{
				treeNode.Nodes.Add(new TreeNode("Movements: " + node.Movements.Count.ToString(CultureInfo.InvariantCulture)));
			}
			if (withAttributs)
			{
				foreach (NcAttribute attribute in node.Attributes)
				{
					treeNode.Nodes.Add(new TreeNode(attribute.mName + " = " + attribute.mVal));
				}
			}
			if (withSolids)
			{
				foreach (NcBaseObj solid in node.Solids)
				{
					TreeNode solidNode = new TreeNode(solid.Name + " (" + solid.GetType().Name + ")");
					solidNode.Tag = solid;
					if (withParameter)
					{
						AddParameters(solidNode, solid);
					}
					treeNode.Nodes.Add(solidNode);
				}
			}
			foreach (NcBaseObj client in node.Clients)
			{
				NcNode child = client as NcNode;
				if (child != null && Show(child))
				{
					treeNode.Nodes.Add(CreateNode(child, layer + 1));
				}
			}
			return treeNode;
		}

		private static void AddParameters(TreeNode treeNode, NcBaseObj obj)
		{
			foreach (NcPara para in obj.Parameter)
			{
				treeNode.Nodes.Add(new TreeNode(para.mName + " = " + para.mVal.dVal.ToString(CultureInfo.InvariantCulture)));
			}
		}
	}
}
