/*
 * A split button that shows and replaces one entry of an AECMaterialList. InitializeSelection must
 * be called first to set the list and index, and Material reads the entry through them. Clicking
 * the button opens the material's own dialog. The drop-down builds a tree of the material
 * database's categories and materials when it first opens; picking a material there copies it into
 * the list and raises MaterialChanged. oldSelectedNode remembers the last picked node, so
 * reopening reselects it and picking it again does nothing.
 */
using Brivelin.CyAEC.Collections;
using Brivelin.CyCore;
using Brivelin.CyCore.UndoRedo;
using Brivelin.CyGUI.Controls;
using Brivelin.PrilaZo;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Brivelin.CyAEC.Materials
{
	[DefaultEvent("MaterialChanged")]
	[ToolboxItem(true)]
	public class AECMaterialDynamicSelector : DropDownSplitButton, ISupportInitialize
	{
		private int aecMaterialIndex;

		private Brivelin.CyAEC.Collections.AECMaterialList aecMaterialList;

		private TreeView treeView;

		private TreeNode oldSelectedNode;

		protected override void ShowDropDown()
		{
			// The tree and its container are built once, on the first drop-down; later openings
			// reuse them without rebuilding the tree.
			if (controlContainer == null)
			{
				treeView = new TreeView();
				treeView.Height = 450;
				treeView.Width = 350;
				treeView.DoubleClick += OnDoubleClick;
				treeView.KeyDown += OnKeyDown;
				treeView.MouseDown += OnMouseDown;
				RefreshTreeView();
				ControlContainer = new DropDownControlContainer(treeView);
				if (controlContainer != null)
				{
					((ToolStripDropDown)controlContainer).Opened += OnControlContainerOpened;
				}
			}
			base.ShowDropDown();
		}

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			// The visual material is loaded on demand before its dialog is shown, and the text and
			// event change only when the dialog returns OK.
			if (Material.VisuMaterial == null)
			{
				Material.LoadVisuMaterial();
			}
			if (Material.ShowDialog(Brivelin.CyCore.Application.MDIWindow) == DialogResult.OK)
			{
				base.Text = Material.Name;
				FireMaterialChanged(null);
			}
		}

		public void BeginInit()
		{
		}

		public void EndInit()
		{
		}

		[Description("Occurs when the user selected another material and the property 'Material' has changed.")]
		public event EventHandler MaterialChanged;

		[Browsable(false)]
		public AECMaterial Material
		{
			get
			{
				if (aecMaterialList == null || aecMaterialIndex < 0 || aecMaterialIndex >= aecMaterialList.Count)
				{
					return null;
				}
				return aecMaterialList[aecMaterialIndex] as AECMaterial;
			}
		}

		public void InitializeSelection(Brivelin.CyAEC.Collections.AECMaterialList aecMaterialList, IAECMaterial aecMaterial)
		{
			// Resolves the material to its index; a material that is not in the list throws rather
			// than leaving the selector empty.
			int num = aecMaterialList.IndexOf(aecMaterial);
			if (num < 0)
			{
				throw new BaseInvalidOperationException("Invalid material assigned to the AECMaterialDynamicSelector.");
			}
			InitializeSelection(aecMaterialList, num);
		}

		public void InitializeSelection(Brivelin.CyAEC.Collections.AECMaterialList aecMaterialList, int aecMaterialIndex)
		{
			// A null list, an index out of range or a null entry throws, so at the time of the
			// call the stored index points at a non-null entry.
			if (aecMaterialList == null || aecMaterialIndex < 0 || aecMaterialIndex >= aecMaterialList.Count || aecMaterialList[aecMaterialIndex] == null)
			{
				throw new BaseInvalidOperationException("Invalid material assigned to the AECMaterialDynamicSelector.");
			}
			this.aecMaterialList = aecMaterialList;
			this.aecMaterialIndex = aecMaterialIndex;
			oldSelectedNode = null;
			base.Text = Material.Name;
		}

		private void OnControlContainerOpened(object sender, EventArgs e)
		{
			TreeNode treeNode = treeView.Nodes[0];
			if (!treeNode.IsExpanded)
			{
				treeNode.Expand();
			}
			// Reuses the remembered node while it still matches the current name. Otherwise it
			// searches the whole tree by node Name, which NewTreeNode sets to the display name,
			// and takes the first match.
			if (oldSelectedNode != null && Material.Name == oldSelectedNode.Name)
			{
				treeView.SelectedNode = oldSelectedNode;
			}
			else
			{
				TreeNode[] array = treeView.Nodes.Find(Material.Name, searchAllChildren: true);
				if (array != null && array.Length != 0)
				{
					treeView.SelectedNode = array[0];
				}
			}
			if (!treeView.Focused)
			{
				treeView.Focus();
			}
		}

		private void OnDoubleClick(object sender, EventArgs e)
		{
			((ToolStripDropDown)controlContainer).Close();
		}

		/// <summary>
		/// A single mouse press on a node selects and applies it at once; double-click and Escape
		/// only close the drop-down.
		/// </summary>
		private void OnMouseDown(object sender, MouseEventArgs e)
		{
			TreeNode nodeAt = treeView.GetNodeAt(e.Location);
			if (nodeAt != null)
			{
				treeView.SelectedNode = nodeAt;
				ProcessSelection();
			}
		}

		private void OnKeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Escape)
			{
				((ToolStripDropDown)controlContainer).Close();
			}
		}

		protected virtual void FireMaterialChanged(EventArgs e)
		{
			if (this.MaterialChanged != null)
			{
				this.MaterialChanged(this, e);
			}
		}

		private void RefreshTreeView()
		{
			if (treeView == null)
			{
				return;
			}
			treeView.Nodes.Clear();
			TreeNode treeNode = NewTreeNode(AECManager.MaterialDatabase.Root.Name, AECManager.MaterialDatabase.Root);
			treeView.Nodes.Add(treeNode);
			InserNodes(treeNode, AECManager.MaterialDatabase.Root);
			treeNode.Expand();
			// Sizes the tree to the root plus its direct children plus 4 pixels: ItemHeight 16
			// with 5 children gives 100, which replaces the 450 set at creation.
			treeView.Height = treeView.ItemHeight * (treeNode.Nodes.Count + 1) + 4;
		}

		private void ProcessSelection()
		{
			if (treeView.SelectedNode == null || treeView.SelectedNode == oldSelectedNode)
			{
				return;
			}
			AECMaterial aECMaterial = treeView.SelectedNode.Tag as AECMaterial;
			if (aECMaterial != null)
			{
				// index is the visual-material slot of the entry being replaced. An entry above
				// index 1 is disposed and replaced by the copy, which takes over its slot. At
				// index 0 or 1 the copy is appended instead and the selector moves to the new last
				// index, so the first two entries are kept.
				int index = aecMaterialList[aecMaterialIndex].VisuMaterialIndex;
				AECMaterial aECMaterial2 = (AECMaterial)aECMaterial.Clone();
				aECMaterial2.LoadVisuMaterial();
				if (aecMaterialIndex > 1)
				{
					((IDisposable)aecMaterialList[aecMaterialIndex]).Dispose();
					aECMaterial2.SetVisuMaterialIndex(index);
					aecMaterialList[aecMaterialIndex] = aECMaterial2;
				}
				else
				{
					aecMaterialList.Add(aECMaterial2);
					aecMaterialIndex = aecMaterialList.Count - 1;
					aECMaterial2.SetVisuMaterialIndex(aecMaterialIndex);
				}
				base.Text = aECMaterial2.Name;
				oldSelectedNode = treeView.SelectedNode;
				((ToolStripDropDown)controlContainer).Close();
				FireMaterialChanged(null);
			}
		}

		private static TreeNode NewTreeNode(string name, object tag)
		{
			return new TreeNode(name)
			{
				Name = name,
				Tag = tag
			};
		}

		/// <summary>
		/// Depth-first: within each category, the subcategories, each with its whole subtree, come
		/// before that category's own materials.
		/// </summary>
		private static void InserNodes(TreeNode parentNode, AECMaterialCategory root)
		{
			foreach (AECMaterialCategory child in root.Children)
			{
				TreeNode treeNode = NewTreeNode(child.Name, child);
				parentNode.Nodes.Add(treeNode);
				InserNodes(treeNode, child);
			}
			foreach (IAECMaterial material in root.Materials)
			{
				AECMaterial aECMaterial = (AECMaterial)(object)material;
				TreeNode treeNode2 = NewTreeNode(aECMaterial.Name, aECMaterial);
				parentNode.Nodes.Add(treeNode2);
			}
		}
	}
}
