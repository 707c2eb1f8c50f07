using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Materials
{
	/// <summary>
	/// Implements an UI component for selecting a material on the fly.
	/// </summary>
	[ToolboxItem(true)]
	[DefaultEvent("MaterialChanged")]
	public class AECMaterialDynamicSelector : DropDownSplitButton, ISupportInitialize
	{
		#region Fields

		int aecMaterialIndex;

		AECMaterialList aecMaterials;

		TreeView treeView;

		TreeNode currentMaterial;

		#endregion

		#region Methods

		/// <summary>
		/// Displays the drop-down list of the splitbutton
		/// <para />Creates a DropDownControlContainer to hold the drop-down list.
		/// </summary>
		protected override void ShowDropDown()
		{
			// Delay populating the drop-down list until the first time that the list needs to be displayed.
			if (controlContainer == null)
			{
				// Create a control to hold the tree view
				this.treeView = new TreeView();
				this.treeView.Height = 450;
				this.treeView.Width = 350;
				this.treeView.DoubleClick += new EventHandler(treeView_DoubleClick);
				this.treeView.KeyDown += new KeyEventHandler(treeView_KeyDown);
				this.treeView.MouseDown += new MouseEventHandler(treeView_MouseDown);

				// Populate the tree view
				PopulateTreeView();

				// Create the drop-down list
				this.ControlContainer = new DropDownControlContainer(this.treeView);

				// When the DropDownControlContainer is opened, select the current material
				if (controlContainer != null)
				{
					controlContainer.Opened += new EventHandler(controlContainer_Opened);
				}
			}

			base.ShowDropDown();
		}

		/// <summary>
		/// A plain click opens the material's own dialog; the visual material is loaded first when
		/// it has not been loaded yet.
		/// </summary>
		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);

			if (Material.VisuMaterial == null)
			{
				Material.LoadVisuMaterial();
			}

			if (Material.ShowDialog(Torvolio.CyCore.Application.MDIWindow) == System.Windows.Forms.DialogResult.OK)
			{
				this.Text = Material.Name;
				FireMaterialChanged(null);
			}
		}

		void controlContainer_Opened(object sender, EventArgs e)
		{
			// Make sure that enough nodes are visible to display the selected item
			TreeNode node = this.treeView.Nodes[0];

			if (!node.IsExpanded)
			{
				node.Expand();
			}

			// Nodes are found by name, so when several materials share a name, the first match in
			// the tree is selected.
			if (currentMaterial != null && Material.Name == currentMaterial.Name)
			{
				this.treeView.SelectedNode = currentMaterial;
			}
			else
			{
				TreeNode[] nodes = this.treeView.Nodes.Find(Material.Name, true);

				if (nodes != null && nodes.Length != 0)
					this.treeView.SelectedNode = nodes[0];
			}

			// Make sure that the tree view has the focus
			if (!this.treeView.Focused)
			{
				this.treeView.Focus();
			}
		}

		void treeView_DoubleClick(object sender, EventArgs e)
		{
			if (controlContainer != null)
			{
				controlContainer.Close();
			}
		}

		/// <summary>
		/// A single mouse press on a node selects it and applies it immediately. Clicking a
		/// category node changes nothing, because its Tag is not an AECMaterial.
		/// </summary>
		void treeView_MouseDown(object sender, MouseEventArgs e)
		{
			TreeNode node = this.treeView.GetNodeAt(e.Location);

			if (node != null)
			{
				this.treeView.SelectedNode = node;
				UpdateDate();
			}
		}

		void treeView_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Escape)
			{
				if (controlContainer != null)
				{
					controlContainer.Close();
				}
			}
		}

		/// <summary>
		/// Raises the <see cref="MaterialChanged"/> event and fires all event handlers.
		/// </summary>
		/// <param name="e"></param>
		virtual protected void FireMaterialChanged(EventArgs e)
		{
			if (MaterialChanged != null)
			{
				MaterialChanged(this, e);
			}
		}

		#region Implementation of ISupportInitialize

		/// <summary>
		/// Does nothing. Initialization is done in <see cref="InitializeSelection"/>.
		/// </summary>
		public void BeginInit()
		{
		}

		/// <summary>
		/// Does nothing. Initialization is done in <see cref="InitializeSelection"/>.
		/// </summary>
		public void EndInit()
		{
		}

		#endregion

		#region Tree related

		void PopulateTreeView()
		{
			if (this.treeView == null)
			{
				return;
			}

			this.treeView.Nodes.Clear();

			TreeNode root = CreateTreeNode(AECManager.MaterialDatabase.Root.Name, AECManager.MaterialDatabase.Root);
			this.treeView.Nodes.Add(root);

			AddChildrenTreeNodes(root, AECManager.MaterialDatabase.Root);

			root.Expand();

			// Make the tree view fill the size of the control
			// Determine the height by multiplying the height of any node by the number of visible nodes
			this.treeView.Height = this.treeView.ItemHeight * (root.Nodes.Count + 1) + 4;
		}

		/// <summary>
		/// Replaces the selected material by a copy of the material of the selected node.
		/// </summary>
		void UpdateDate()
		{
			if (this.treeView.SelectedNode != null)
			{
				if (this.treeView.SelectedNode == currentMaterial)
				{
					return;
				}

				AECMaterial selectedMaterial = this.treeView.SelectedNode.Tag as AECMaterial;

				if (selectedMaterial != null)
				{
					// The old visual material slot is kept, so the replacement draws with the same
					// index.
					int visuMaterialIndex = aecMaterials[aecMaterialIndex].VisuMaterialIndex;
					AECMaterial newMaterial = (AECMaterial)selectedMaterial.Clone();
					newMaterial.LoadVisuMaterial();

					// Indices 0 and 1 are not replaced in place. A new entry is appended instead
					// and the selector moves to it, so those shared entries are never disposed.
					if (aecMaterialIndex > 1)
					{
						((IDisposable)aecMaterials[aecMaterialIndex]).Dispose();
						newMaterial.SetVisuMaterialIndex(visuMaterialIndex);
						aecMaterials[aecMaterialIndex] = newMaterial;
					}
					else
					{
						aecMaterials.Add(newMaterial);
						aecMaterialIndex = aecMaterials.Count - 1;
						newMaterial.SetVisuMaterialIndex(aecMaterialIndex);
					}

					this.Text = newMaterial.Name;
					currentMaterial = this.treeView.SelectedNode;
					controlContainer.Close();
					FireMaterialChanged(null);
				}
			}
		}

		TreeNode CreateTreeNode(string name, object tag)
		{
			return new TreeNode(name) { Name = name, Tag = tag };
		}

		void AddChildrenTreeNodes(TreeNode node, AECMaterialCategory category)
		{
			foreach (AECMaterialCategory child in category.Children)
			{
				TreeNode nodeChild = CreateTreeNode(child.Name, child);

				node.Nodes.Add(nodeChild);

				AddChildrenTreeNodes(nodeChild, child);
			}

			foreach (IAECMaterial material in category.Materials)
			{
				// Every material in the database is assumed to be an AECMaterial; any other
				// IAECMaterial makes this cast throw.
				AECMaterial mat = (AECMaterial)(object)material;
				TreeNode nodeChild = CreateTreeNode(mat.Name, mat);

				node.Nodes.Add(nodeChild);
			}
		}
		#endregion

		#endregion

		#region Events

		/// <summary>
		/// Occurs when the user selected another material and the property 'Material'
		/// has changed.
		/// </summary>
		[Description("Occurs when the user selected another material and the property 'Material' has changed.")]
		public event EventHandler MaterialChanged;

		#endregion

		#region Properties

		/// <summary>
		/// Gets the selected material.
		/// </summary>
		[Browsable(false)]
		public AECMaterial Material
		{
			get
			{
				// Returns null until InitializeSelection has been called, or when the index is
				// outside the list.
				if (this.aecMaterials == null || aecMaterialIndex < 0 || aecMaterialIndex >= aecMaterials.Count)
				{
					return null;
				}

				return aecMaterials[aecMaterialIndex] as AECMaterial;
			}
		}

		#endregion

		#region Initialization

		/// <summary>
		/// Initializes the <see cref="AECMaterialDynamicSelector"/> for the selection
		/// of a <see cref="AECMaterial"/>.
		/// </summary>
		/// <param name="aecMaterialList">A list of <see cref="AECMaterial"/>'s.
		/// <para />One gets the <see cref="AECMaterial"/> using this list and the <paramref name="aecMaterialIndex"/> (see `Material').</param>
		/// <param name="aecMaterial">Select an element of the list of <see cref="AECMaterial"/>'s specified in <paramref name="aecMaterialList"/>.</param>
		public void InitializeSelection(AECMaterialList aecMaterialList, IAECMaterial aecMaterial)
		{
			// Throws when the material is not in the list, so a selection always refers to an
			// existing entry.
			int index = aecMaterialList.IndexOf(aecMaterial);

			if (index < 0)
			{
				throw new BaseInvalidOperationException("Invalid material assigned to the AECMaterialDynamicSelector.");
			}

			InitializeSelection(aecMaterialList, index);
		}

		/// <summary>
		/// Initializes the <see cref="AECMaterialDynamicSelector"/> for the selection
		/// of a <see cref="AECMaterial"/>.
		/// </summary>
		/// <param name="aecMaterialList">A list of <see cref="AECMaterial"/>'s.
		/// <para />One gets the <see cref="AECMaterial"/> using this list and the <paramref name="aecMaterialIndex"/> (see `Material').</param>
		/// <param name="aecMaterialIndex">Index of the <see cref="AECMaterial"/>. One gets the <see cref="AECMaterial"/> using
		/// the <paramref name="aecMaterialList"/> and this index (see `Material').</param>
		public void InitializeSelection(AECMaterialList aecMaterialList, int aecMaterialIndex)
		{
			if (aecMaterialList == null ||
				aecMaterialIndex < 0 ||
				aecMaterialIndex >= aecMaterialList.Count ||
				aecMaterialList[aecMaterialIndex] == null)
			{
				throw new BaseInvalidOperationException("Invalid material assigned to the AECMaterialDynamicSelector.");
			}

			// The list is kept by reference, and UpdateDate later changes it in place by replacing
			// or appending entries.
			this.aecMaterials = aecMaterialList;
			this.aecMaterialIndex = aecMaterialIndex;
			this.currentMaterial = null;
			this.Text = Material.Name;
		}

		#endregion
	}
}
