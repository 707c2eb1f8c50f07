using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore.Controls
{
	/// <summary>
	/// A tree with check boxes of the object categories (<see cref="Application.Categories"/>, or
	/// <see cref="SupportedCategories"/>): a node for each category, below it a node for each of
	/// its object types and, with <see cref="ShowVisibilitySubTypes"/>, a node for each sub type of
	/// a type. The checked type and sub type nodes are <see cref="CheckedTypes"/> and
	/// <see cref="CheckedSubTypes"/>.
	/// </summary>
	public class CategoriesTree : TreeView
	{
		private Categories supportedCategories;
		private bool extendedCheckBoxes;
		private bool showVisibilitySubTypes;
		private int updateCount;
		private bool checking;

		public CategoriesTree()
		{
			this.CheckBoxes = true;
		}

		/// <summary>
		/// With extended check boxes, checking a node checks all nodes below it, and a node is
		/// checked while any node below it is.
		/// </summary>
		public bool ExtendedCheckBoxes
		{
			get { return this.extendedCheckBoxes; }
			set { this.extendedCheckBoxes = value; }
		}

		public bool ShowVisibilitySubTypes
		{
			get { return this.showVisibilitySubTypes; }
			set
			{
				this.showVisibilitySubTypes = value;
				this.RebuildTree();
			}
		}

		/// <summary>
		/// The categories the tree shows; null for the application's categories.
		/// </summary>
		public Categories SupportedCategories
		{
			get { return this.supportedCategories; }
			set
			{
				this.supportedCategories = value;
				this.RebuildTree();
			}
		}

		private Categories ShownCategories
		{
			get { return this.supportedCategories ?? Application.Categories; }
		}

		public void BeginTreeUpdate()
		{
			if (this.updateCount++ == 0)
			{
				this.BeginUpdate();
			}
		}

		public void EndTreeUpdate()
		{
			if (this.updateCount > 0 && --this.updateCount == 0)
			{
				this.EndUpdate();
			}
		}

		/// <summary>
		/// The object types whose nodes are checked; setting it checks exactly those types.
		/// </summary>
		public TypeList CheckedTypes
		{
			get
			{
				TypeList types = new TypeList();
				foreach (TreeNode node in this.AllNodes())
				{
					Type type = node.Tag as Type;
					if (type != null && node.Checked && !types.Contains(type))
					{
						types.Add(type);
					}
				}
				return types;
			}
			set
			{
				this.EnsureTree();
				this.checking = true;
				try
				{
					foreach (TreeNode node in this.AllNodes())
					{
						Type type = node.Tag as Type;
						if (type != null)
						{
							node.Checked = value != null && value.Contains(type);
						}
					}
					this.UpdateCategoryChecks(this.Nodes);
				}
				finally
				{
					this.checking = false;
				}
			}
		}

		/// <summary>
		/// For each type with sub types, which of its sub type nodes are checked; setting it checks
		/// the sub type nodes after the flags (types missing in the list keep their nodes).
		/// </summary>
		public VisibilitySubTypeList CheckedSubTypes
		{
			get
			{
				VisibilitySubTypeList list = this.ShownCategories.CreateSubTypeList();
				foreach (VisibilitySubType subType in list)
				{
					subType.SelectNone();
				}
				foreach (TreeNode node in this.AllNodes())
				{
					SubTypeTag tag = node.Tag as SubTypeTag;
					if (tag != null && node.Checked)
					{
						VisibilitySubType subType = list.GetVisibilitySubType(tag.BaseObjectType);
						if (subType != null && tag.Index < subType.Flags.Length)
						{
							subType.Flags[tag.Index] = true;
						}
					}
				}
				return list;
			}
			set
			{
				this.EnsureTree();
				if (value == null)
				{
					return;
				}
				this.checking = true;
				try
				{
					foreach (TreeNode node in this.AllNodes())
					{
						SubTypeTag tag = node.Tag as SubTypeTag;
						if (tag == null)
						{
							continue;
						}
						VisibilitySubType subType = value.GetVisibilitySubType(tag.BaseObjectType);
						if (subType != null && tag.Index < subType.Flags.Length)
						{
							node.Checked = subType.Flags[tag.Index];
						}
					}
				}
				finally
				{
					this.checking = false;
				}
			}
		}

		public void SelectAll()
		{
			this.SetAllChecks(delegate(bool isChecked) { return true; });
		}

		public void SelectNone()
		{
			this.SetAllChecks(delegate(bool isChecked) { return false; });
		}

		/// <summary>
		/// Turns every type and sub type check over; the category nodes follow.
		/// </summary>
		public void SelectionInvert()
		{
			this.SetAllChecks(delegate(bool isChecked) { return !isChecked; });
		}

		private void SetAllChecks(Func<bool, bool> newCheck)
		{
			this.EnsureTree();
			this.checking = true;
			try
			{
				foreach (TreeNode node in this.AllNodes())
				{
					if (node.Tag is Type || node.Tag is SubTypeTag)
					{
						node.Checked = newCheck(node.Checked);
					}
				}
				this.UpdateCategoryChecks(this.Nodes);
			}
			finally
			{
				this.checking = false;
			}
		}

		protected override void OnAfterCheck(TreeViewEventArgs e)
		{
			base.OnAfterCheck(e);
			if (this.checking || !this.extendedCheckBoxes || e.Node == null)
			{
				return;
			}
			this.checking = true;
			try
			{
				SetSubtreeChecks(e.Node, e.Node.Checked);
				this.UpdateCategoryChecks(this.Nodes);
			}
			finally
			{
				this.checking = false;
			}
		}

		private static void SetSubtreeChecks(TreeNode node, bool isChecked)
		{
			foreach (TreeNode child in node.Nodes)
			{
				child.Checked = isChecked;
				SetSubtreeChecks(child, isChecked);
			}
		}

		/// <summary>
		/// A category node is checked while any node below it is.
		/// </summary>
		private bool UpdateCategoryChecks(TreeNodeCollection nodes)
		{
			bool anyChecked = false;
			foreach (TreeNode node in nodes)
			{
				if (node.Tag is BaseObjectCategory)
				{
					node.Checked = this.UpdateCategoryChecks(node.Nodes);
				}
				anyChecked |= node.Checked;
			}
			return anyChecked;
		}

		private void EnsureTree()
		{
			if (this.Nodes.Count == 0)
			{
				this.RebuildTree();
			}
		}

		private void RebuildTree()
		{
			this.BeginTreeUpdate();
			try
			{
				this.Nodes.Clear();
				foreach (BaseObjectCategory category in this.ShownCategories)
				{
					this.AddCategoryNode(this.Nodes, category);
				}
			}
			finally
			{
				this.EndTreeUpdate();
			}
		}

		private void AddCategoryNode(TreeNodeCollection nodes, BaseObjectCategory category)
		{
			TreeNode categoryNode = nodes.Add(category.Name);
			categoryNode.Tag = category;
			foreach (BaseObjectCategory sub in category.SubCategories)
			{
				this.AddCategoryNode(categoryNode.Nodes, sub);
			}
			foreach (TypeStringPair pair in category.BaseObjectTypes)
			{
				TreeNode typeNode = categoryNode.Nodes.Add(pair.Value);
				typeNode.Tag = pair.Key;
				string[] subTypeNames;
				if (this.showVisibilitySubTypes && category.BaseObjectSubTypes.TryGetValue(pair.Key, out subTypeNames))
				{
					for (int i = 0; i < subTypeNames.Length; i++)
					{
						TreeNode subTypeNode = typeNode.Nodes.Add(subTypeNames[i]);
						subTypeNode.Tag = new SubTypeTag(pair.Key, i);
					}
				}
			}
		}

		private IEnumerable<TreeNode> AllNodes()
		{
			Stack<TreeNode> stack = new Stack<TreeNode>();
			for (int i = this.Nodes.Count - 1; i >= 0; i--)
			{
				stack.Push(this.Nodes[i]);
			}
			while (stack.Count > 0)
			{
				TreeNode node = stack.Pop();
				yield return node;
				for (int i = node.Nodes.Count - 1; i >= 0; i--)
				{
					stack.Push(node.Nodes[i]);
				}
			}
		}

		/// <summary>
		/// The tag of a sub type node: the object type and the index of the sub type.
		/// </summary>
		private sealed class SubTypeTag
		{
			public readonly Type BaseObjectType;
			public readonly int Index;

			public SubTypeTag(Type baseObjectType, int index)
			{
				this.BaseObjectType = baseObjectType;
				this.Index = index;
			}
		}
	}
}
