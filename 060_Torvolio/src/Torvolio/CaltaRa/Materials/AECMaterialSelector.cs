/*
 * A split button that shows the name of one entry in an AEC material list and lets the user
 * replace that entry. Clicking the main part opens the current material's own dialog. Opening the
 * drop-down builds, on first use only, a tree of the material database's categories and materials.
 * A mouse press on a material node disposes the list's current entry, stores a clone that keeps
 * its visual material index, and raises MaterialChanged. InitializeSelection must run first,
 * because Material stays null until a list and a valid index are set, and the click and drop-down
 * handlers use it.
 */
using System;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyCore;
using Torvolio.CyGUI.Controls;
using System.ComponentModel;
using Torvolio.PrilaZo;
using System.Windows.Forms;

namespace Torvolio.CaltaRa.Materials
{
	/// <summary>
	/// Represents a component to select AEC materials.
	/// </summary>
	[ToolboxItem(true)]
	[DefaultEvent("MaterialChanged")]
	public class AECMaterialSelector : DropDownSplitButton, ISupportInitialize
	{
		#region Fields

		/// <summary>
		/// Position, within m_aecmlMaterials, of the entry this button edits. Only
		/// InitializeSelection sets it.
		/// </summary>
		int	m_iMaterialIndex;
		AECMaterialList m_aecmlMaterials;
		System.Windows.Forms.TreeView	m_tvMaterials;
		/// <summary>
		/// Node last passed through ApplySelectedNode. It lets a repeated press on the same node
		/// return early and lets a reopened drop-down reselect that node.
		/// </summary>
		TreeNode		m_tnSelected;
		/// <summary>
		/// When true, ApplySelectedNode ignores every selection, so the tree can be browsed without
		/// changing the material.
		/// </summary>
		bool			m_bDynamicList;

		#endregion

		#region Construction

		/// <summary>
		/// Initializes a new instance of the <see cref="Torvolio.CyAEC.Materials.AECMaterialSelector"/> class.
		/// </summary>
		public AECMaterialSelector() : base()
		{
			// Flat style with a zero border, so the button has no outline.
			this.FlatStyle = FlatStyle.Flat;
			this.FlatAppearance.BorderSize = 0;
		}

		/// <summary>
		/// Shows the drop-down portion of the <see cref="System.Windows.Forms.ToolStripSplitButton"/>.
		/// </summary>
		protected override void ShowDropDown()
		{
			// The tree and its container are created once. FillTree runs only here, so the tree
			// shows the database as it was when the drop-down first opened.
			if ( this.controlContainer == null )
			{
				#region New

				m_tvMaterials = new System.Windows.Forms.TreeView();
				m_tvMaterials.Height = 450;
				m_tvMaterials.Width = 350;
				m_tvMaterials.DoubleClick += new System.EventHandler(this.OnTreeDoubleClick);
				m_tvMaterials.KeyDown		+= new System.Windows.Forms.KeyEventHandler(this.OnTreeKeyDown);
				m_tvMaterials.MouseDown	+= new System.Windows.Forms.MouseEventHandler(this.OnTreeMouseDown);

				this.FillTree();

				// The Opened handler is attached only if this assignment leaves the
				// controlContainer field non-null.
				base.ControlContainer = new Torvolio.CyGUI.Controls.DropDownControlContainer(m_tvMaterials);

				if ( this.controlContainer != null )
				{
					this.controlContainer.Opened += new EventHandler(this.OnDropDownOpened);
				}

				#endregion
			}

			base.ShowDropDown();

			return;
		}

		/// <summary>
		/// When the user clicks the button.
		/// </summary>
		/// <param name="e">Event arguments.</param>
		protected override void OnClick(System.EventArgs e)
		{
			base.OnClick(e);

			// The visual material is loaded on demand before the material's dialog can use it.
			if ( Material.VisuMaterial == null )
			{
				Material.LoadVisuMaterial();
			}

			if ( Material.ShowDialog(Torvolio.CyCore.Application.MDIWindow) == System.Windows.Forms.DialogResult.OK )
			{
				this.Text = Material.Name;
				// MaterialChanged is raised with null event arguments, as it is from
				// ApplySelectedNode.
				this.FireMaterialChanged(null);
			}

			return;
		}

		#endregion

		#region ISupportInitialize Members

		/// <summary>
		/// Signals the object that initialization is starting.
		/// </summary>
		public void BeginInit()
		{
			// BeginInit and EndInit do nothing. They exist only to satisfy ISupportInitialize for
			// the designer.
			return;
		}

		/// <summary>
		/// Signals the object that initialization is complete.
		/// </summary>
		public void EndInit()
		{
			return;
		}

		#endregion

		#region Events

		/// <summary>
		/// Occurs when the user selected another material and the property 'Material' has changed.
		/// </summary>
		[Description("Occurs when the user selected another material and the property 'Material' has changed.")]
		public event EventHandler MaterialChanged;

		#endregion

		#region Properties

		/// <summary>
		/// Gets the selected material in the list.
		/// </summary>
		[Browsable(false)]
		public AECMaterial Material
		{
			get
			{
				// Yields null when no list is set or the index is out of range. For example, index
				// 3 in a list of 3 gives null.
				if ( ( this.m_aecmlMaterials == null ) || ( this.m_iMaterialIndex < 0 ) || ( this.m_iMaterialIndex >= this.m_aecmlMaterials.Count ) )
				{
					return null;
				}

				return this.m_aecmlMaterials[this.m_iMaterialIndex] as AECMaterial;
			}
		}

		/// <summary>
		/// Represents if the button is a dynamic list-button for materials class and subclasses.
		/// </summary>
		public bool DynamicList
		{
			get
			{
				return m_bDynamicList;
			}
			set
			{
				m_bDynamicList = value;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Initializes this instance.
		/// </summary>
		/// <param name="aecMaterialList">The reference list of AEC materials.</param>
		/// <param name="aecMaterial">The AEC material to select first.</param>
		public void InitializeSelection(AECMaterialList aecMaterialList, IAECMaterial aecMaterial)
		{
			// Maps the material to its position and rejects a material that is not in the list.
			// The index overload then runs its own checks.
			int iIndex = aecMaterialList.IndexOf(aecMaterial);
			if ( iIndex < 0 )
			{
				throw new BaseInvalidOperationException("Invalid material assigned to the AECMaterialSelector.");
			}

			this.InitializeSelection(aecMaterialList, iIndex);

			return;
		}

		/// <summary>
		/// Initializes the specified AEC material list.
		/// </summary>
		/// <param name="aecMaterialList">The reference list of AEC materials.</param>
		/// <param name="aecMaterialIndex">The AEC material index to select first.</param>
		public void InitializeSelection(AECMaterialList aecMaterialList, int aecMaterialIndex)
		{
			// Rejects a null list, an index outside 0..Count-1, or a null entry. When these pass,
			// the button text becomes the material's name.
			if ( ( aecMaterialList == null ) || ( aecMaterialIndex < 0 ) || ( aecMaterialIndex >= aecMaterialList.Count ) || ( aecMaterialList[aecMaterialIndex] == null ) )
			{
				throw new BaseInvalidOperationException("Invalid material assigned to the AECMaterialSelector.");
			}

			this.m_aecmlMaterials	= aecMaterialList;
			this.m_iMaterialIndex	= aecMaterialIndex;
			this.Text				= this.Material.Name;

			return;
		}

		private void OnDropDownOpened(object sender, EventArgs e)
		{
			// FillTree always adds exactly one root node, so index 0 is that root.
			TreeNode tnRoot = m_tvMaterials.Nodes[0];

			if ( !tnRoot.IsExpanded )
			{
				tnRoot.Expand();
			}

			// The cached node is reused only while its key still equals the current material name.
			// Otherwise the whole tree is searched by key, and with duplicate names the first
			// match wins.
			if ( ( this.m_tnSelected != null ) && ( this.Material.Name == this.m_tnSelected.Name ) )
			{
				m_tvMaterials.SelectedNode = this.m_tnSelected;
			}
			else
			{
				TreeNode[] tnaFound = m_tvMaterials.Nodes.Find(this.Material.Name, true);
				if ( ( tnaFound != null ) && ( tnaFound.Length > 0 ) )
				{
					m_tvMaterials.SelectedNode = tnaFound[0];
				}
			}

			if ( !m_tvMaterials.Focused )
			{
				m_tvMaterials.Focus();
			}
			return;
		}

		private void OnTreeDoubleClick(object sender, EventArgs e)
		{
			this.controlContainer.Close();
			return;
		}

		private void OnTreeMouseDown(object sender, MouseEventArgs e)
		{
			// A single mouse press selects and applies the node at once. A double-click only
			// closes the drop-down.
			TreeNode tnClicked = m_tvMaterials.GetNodeAt(e.Location);
			if ( tnClicked != null )
			{
				m_tvMaterials.SelectedNode = tnClicked;
				this.ApplySelectedNode();
			}
			return;
		}

		private void OnTreeKeyDown(object sender, KeyEventArgs e)
		{
			// Only Escape is handled here. Moving with the arrow keys changes SelectedNode but
			// applies nothing, because ApplySelectedNode runs only on a mouse press.
			if ( e.KeyCode == System.Windows.Forms.Keys.Escape )
			{
				this.controlContainer.Close();
			}
			return;
		}

		/// <summary>
		/// Raises the <see cref="MaterialChanged"/> event.
		/// </summary>
		/// <param name="e">Event arguments.</param>
		protected virtual void FireMaterialChanged(EventArgs e)
		{
			if ( MaterialChanged != null )
			{
				MaterialChanged(this, e);
			}
		}

		private void FillTree()
		{
			if ( m_tvMaterials == null )
			{
				return;
			}

			m_tvMaterials.Nodes.Clear();

			TreeNode tnRoot = CreateNode(AECManager.MaterialDatabase.Root.Name, AECManager.MaterialDatabase.Root);
			m_tvMaterials.Nodes.Add(tnRoot);

			AddChildNodes(tnRoot, AECManager.MaterialDatabase.Root);

			tnRoot.Expand();

			// Sizes the tree to the root plus its direct children, plus 4 pixels, replacing the
			// 450 set earlier. For example, an ItemHeight of 16 and 5 children gives 16 * 6 + 4 =
			// 100.
			m_tvMaterials.Height = m_tvMaterials.ItemHeight * (tnRoot.Nodes.Count + 1) + 4;

			return;
		}

		private void ApplySelectedNode()
		{
			if ( ( m_tvMaterials.SelectedNode == null ) || ( DynamicList == true ) )
			{
				return;
			}

			if ( m_tvMaterials.SelectedNode == m_tnSelected )
			{
				return;
			}

			AECMaterial amat = m_tvMaterials.SelectedNode.Tag as AECMaterial;

			if ( amat != null )
			{
				// The old entry's visual material index is read before the entry is disposed, then
				// given to the clone.
				int iMBIndex = m_aecmlMaterials[m_iMaterialIndex].VisuMaterialIndex;

				(m_aecmlMaterials[m_iMaterialIndex] as IDisposable).Dispose();

				AECMaterial aecamClone;
				// The list receives a clone, not the database's own object, so the database entry
				// is not the one later disposed.
				aecamClone = (AECMaterial)amat.Clone();
				aecamClone.LoadVisuMaterial();
				aecamClone.SetVisuMaterialIndex(iMBIndex);
				m_aecmlMaterials[m_iMaterialIndex] = aecamClone;
				this.Text = aecamClone.Name;
			}

			// This is also updated for category nodes, so a second press on the same category
			// returns early.
			this.m_tnSelected = m_tvMaterials.SelectedNode;

			if ( amat != null )
			{
				// Only a material node closes the drop-down and raises the event. A category node
				// just stays selected.
				this.controlContainer.Close();
				this.FireMaterialChanged(null);
			}

			return;
		}

		private static TreeNode CreateNode(string name, object tag)
		{
			// Name is set to the text so that Nodes.Find can locate a node by material name.
			return new TreeNode(name) { Name = name, Tag = tag };
		}

		private static void AddChildNodes(TreeNode parentNode, AECMaterialCategory category)
		{
			// Each category's subcategories are added, recursively, before its materials, giving a
			// depth-first tree.
			foreach ( AECMaterialCategory amc in category.Children )
			{
				TreeNode tnNew = CreateNode(amc.Name, amc);
				parentNode.Nodes.Add(tnNew);
				AddChildNodes(tnNew, amc);
			}

			foreach ( IAECMaterial mat in category.Materials )
			{
				// The cast throws InvalidCastException if any material in the category is not an
				// AECMaterial.
				AECMaterial amat = (AECMaterial)mat;

				TreeNode tnNew = CreateNode(amat.Name, amat);
				parentNode.Nodes.Add(tnNew);
			}

			return;
		}

		#endregion

		#region Initialization

		/// <summary>
		/// This only suspends and resumes layout, with no controls in between.
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();
			this.ResumeLayout(false);
		}

		#endregion
	}
}
