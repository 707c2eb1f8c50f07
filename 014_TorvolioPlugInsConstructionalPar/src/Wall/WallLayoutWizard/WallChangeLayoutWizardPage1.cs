/*
 * Lets the user choose a search scope with radio buttons, lists the wall layout types that
 * EditWallLayoutData holds after ComputeWalls (each with a description, a thickness and a preview
 * image), and shows the layers of the chosen type with a checkbox to lock one of them.
 * OnInitDialogPage binds the wizard's Data, fills the grids and keeps a copy in oldData. Each
 * later activation passes that copy to CopyValuesFrom and refills the grids. Row selection flows
 * into selectedWallType, selectedRowIndex and assignedData.CurrentIndex, and the second page reads
 * selectedWallType through WizardPages[0]. UpdateDialogData moves the scope between the radio
 * buttons and SearchOptions, and updatingDialogData blocks re-entry from CheckedChanged.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.ConstructionalParts.Resources;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
	/// <summary>
	/// First page of the wizard for editing a wall layout, gathers walls to edit.
	/// </summary>
	public class WallChangeLayoutWizardPage1 : CyWizardPage
	{
		// The data
		private EditWallLayoutData assignedData;
		/// <summary>
		/// Layout type of the highlighted target row. WallChangeLayoutWizardPage2 reads this field
		/// to know which layout to edit, and the lock checkboxes write LockedLayerIndex into it.
		/// </summary>
		internal WallLayoutType selectedWallType;
		/// <summary>
		/// Copy of assignedData taken in OnInitDialogPage after the first grid fill. Each later
		/// activation hands it to CopyValuesFrom before rebuilding the grids.
		/// </summary>
		internal WallLayoutData oldData;
		/// <summary>
		/// Row last entered in the target grid. UpdateDataGrid uses it to pick selectedWallType and
		/// the layer list after a refill; it starts at 0 for a new page.
		/// </summary>
		internal int selectedRowIndex;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public WallChangeLayoutWizardPage1()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Rebuilds the target grid from assignedData. The preview images in column 2 are disposed
		/// before the rows are cleared, since each refill creates new ones. With a null
		/// assignedData or no layout types, the grid stays empty and selectedWallType keeps its
		/// previous value.
		/// </summary>
		private void UpdateDataGrid()
		{
			foreach(DataGridViewRow row in this.dgvTargetWalls.Rows)
			{
				(row.Cells[2].Value as Image)?.Dispose();
			}

			this.dgvTargetWalls.Rows.Clear();

			this.assignedData?.ComputeWalls(null);

			if(this.assignedData?.WallLayoutTypes.Count > 0)
			{
				foreach(WallLayoutType e in this.assignedData.WallLayoutTypes)
				{
					this.dgvTargetWalls.Rows.Add(new object[]
					{
						BaseWallProperties.GetTypeDescription((int)e.WallType),
						Util.Round(e.Thickness, 3), e.LayoutProps.CreatePreviewImage(100, 100, true, 100, 100)
					});
				}

				this.dgvTargetWalls.Rows[0].Selected = true;

				// selectedWallType and the layer grid are taken from selectedRowIndex, the last
				// row entered. It must be below WallLayoutTypes.Count, or the indexer throws.
				this.selectedWallType = this.assignedData.WallLayoutTypes[this.selectedRowIndex];

				this.UpdateLayoutGrid(this.selectedRowIndex);
			}
		}

		/// <summary>
		/// Called when the user wants to leave this page.
		/// </summary>
		/// <param name="sender">The source wizard.</param>
		/// <param name="e">The selection args.</param>
		public override void OnPageDeactivating(CyWizard sender, CyWizardPageSelectionCancelEventArgs e)
		{
			// Blocks leaving the page when nothing is selected, unless the wizard already asked
			// to cancel.
			if(dgvTargetWalls.SelectedRows.Count == 0 && !e.Cancel)
			{
				MessageBox.Show(Strings.msgNoWallSelected, Strings.strNoWallSelectedCaption);

				e.Cancel = true;

				return;
			}

			// Pushes the highlighted row into the shared state: selectedWallType for the next page
			// and CurrentIndex inside assignedData.
			if(this.dgvTargetWalls.SelectedRows.Count > 0)
			{
				selectedWallType = this.assignedData.WallLayoutTypes[this.dgvTargetWalls.SelectedRows[0].Index];
				this.assignedData.CurrentIndex = this.dgvTargetWalls.SelectedRows[0].Index;
			}
		}

		/// <summary>
		/// Called when the page is activated.
		/// </summary>
		/// <param name="sender">The source wizard.</param>
		/// <param name="cea">The selection args.</param>
		public override void OnPageActivated(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
		{
			// A page activated before OnInitDialogPage has bound the data skips the restore and
			// refill.
			if(this.assignedData != null)
			{
				this.assignedData.CopyValuesFrom(this.oldData);

				this.UpdateDataGrid();
			}

			base.OnPageActivated(sender, cea);
		}

		/// <summary>
		/// Initializes the page.
		/// </summary>
		/// <param name="sender">The source object.</param>
		/// <param name="e">The event args.</param>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// The wizard's Data must be an EditWallLayoutData, because the WallLayoutTypes access
			// further down assumes assignedData is not null.
			this.assignedData = this.Data as EditWallLayoutData;

			base.OnInitDialogPage(sender, e);

			this.UpdateDataGrid();

			// The copy is taken after UpdateDataGrid has run ComputeWalls, so it reflects the
			// state after that computation.
			this.oldData = new EditWallLayoutData(this.assignedData);

			if(this.assignedData.WallLayoutTypes.Count > 0)
			{
				// The first layout type's owner wall is the reference. The selected-walls scope
				// stays disabled unless the document selection holds another BaseWall that is
				// neither a BaseStripFoundation nor a BaseBearer. Example: selecting the wall
				// itself plus a bearer leaves it disabled, while adding a second ordinary wall
				// enables it. If Parent is not a BaseWall, the option keeps its designer state.
				BaseWall wall = this.assignedData.WallLayoutTypes[0].LayoutProps.Parent as BaseWall;

				if(wall != null)
				{
					this.optSelectedWalls.Enabled = false;

					foreach(Torvolio.CyCore.IBaseObject obj in wall.Document.SelectedObjects)
					{
						if((obj as BaseWall) != null && !(obj is BaseStripFoundation) && !(obj is BaseBearer) && obj != wall)
						{
							this.optSelectedWalls.Enabled = true;
							return;
						}
					}
				}
			}
		}

		/// <summary>
		/// Called if UpdateDialogData() was invoked by the CyGUI framework.
		/// Setting the resulting value works as follows:
		/// 0 if data update should be ignored
		/// 1 if the update failed
		/// 2 if the value was set or the control enabled properly
		/// 3 if the parameter updateDialogData == true and the item could not be set.
		/// 4 if the parameter updateDialogData == false and the data is not synchronized.
		/// </summary>
		/// <param name="updateDialogData">if true the data moves from the dialog into the data object, otherwise the dialog values get set.</param>
		/// <returns>The status flag.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Setting Checked on the radio buttons below raises CheckedChanged, which calls back
			// into this method; the flag turns those nested calls into DataUpdateIgnored.
			if(this.updatingDialogData)
			{
				return UpdateDialogDataResult.DataUpdateIgnored;
			}

			if(this.assignedData == null)
			{
				return UpdateDialogDataResult.ComputationFailed;
			}

			this.updatingDialogData = true;

			UpdateDialogDataResult result;

			if(updateDialogData)
			{
				// The first checked button in the order Buildings, CurrentBuilding, CurrentStory,
				// CurrentFoil wins, and if none is checked the scope falls back to
				// SelectedElements. The grid is then rebuilt with the new scope.
				this.assignedData.SearchOptions = this.optBuildings.Checked ? ItemListSearchOptions.Buildings : this.optCurrentBuilding.Checked ? ItemListSearchOptions.CurrentBuilding : this.optCurrentStory.Checked ? ItemListSearchOptions.CurrentStory : this.optCurrentFoil.Checked ? ItemListSearchOptions.CurrentFoil : ItemListSearchOptions.SelectedElements;

				this.UpdateDataGrid();

				result = UpdateDialogDataResult.ValueSet;
			}
			else
			{
				this.optBuildings.Checked = this.assignedData.SearchOptions == ItemListSearchOptions.Buildings;
				this.optCurrentBuilding.Checked = this.assignedData.SearchOptions == ItemListSearchOptions.CurrentBuilding;
				this.optCurrentStory.Checked = this.assignedData.SearchOptions == ItemListSearchOptions.CurrentStory;
				this.optCurrentFoil.Checked = this.assignedData.SearchOptions == ItemListSearchOptions.CurrentFoil;
				this.optSelectedWalls.Checked = this.assignedData.SearchOptions == ItemListSearchOptions.SelectedElements;

				result = UpdateDialogDataResult.DataSyncNecessary;
			}

			this.updatingDialogData = false;

			// return
			return result;
		}

		/// <summary>
		/// Runs for each radio button whose Checked state changes, so one switch can trigger the
		/// dialog-to-data update for both the unchecked and the newly checked button.
		/// </summary>
		private void OnRadioButton_CheckedChanged(object sender, EventArgs e)
		{
			this.UpdateDialogData(/* updateDialogData = */true);
		}

		/// <summary>
		/// Only clicks in column 2, the lock checkbox, count. The grid is read-only, so the state
		/// is set here: the clicked row toggles and every other row is cleared, keeping at most one
		/// locked layer. Example: with row 1 locked, clicking row 1 gives LockedLayerIndex -1, and
		/// clicking row 2 gives 2 and clears row 1. A header click (RowIndex -1) matches no row and
		/// unlocks everything.
		/// </summary>
		private void LayerDataGridView_CellClick(object sender, DataGridViewCellEventArgs e)
		{
			if(e.ColumnIndex != 2)
				return;

			this.selectedWallType.LockedLayerIndex = -1;

			for(int i = 0; i < this.dgvLayout.Rows.Count; i++)
			{
				DataGridViewCheckBoxCell cell = (DataGridViewCheckBoxCell)this.dgvLayout.Rows[i].Cells[2];

				if(e.RowIndex == i && this.selectedWallType.LayoutProps.Layers.Count > i)
				{
					if(!(bool)cell.Value)
					{
						cell.Value = true;

						this.selectedWallType.LockedLayerIndex = e.RowIndex;
					}
					else
						cell.Value = false;
				}
				else
					cell.Value = false;
			}
		}

		/// <summary>
		/// Refills the layer grid for the entered row and makes its layout type the current one;
		/// the rebuilt layer rows show every lock checkbox cleared.
		/// </summary>
		private void TargetDataGridView_RowEnter(object sender, DataGridViewCellEventArgs e)
		{
			this.UpdateLayoutGrid(e.RowIndex);
			this.selectedWallType = this.assignedData.WallLayoutTypes[e.RowIndex];
			this.selectedRowIndex = e.RowIndex;
		}

		private void UpdateLayoutGrid(int rowIndex)
		{
			// Units[1] is cloned on each call. Layer widths are converted with GetDefaultValue and
			// rounded to that unit's DecimalPlaces, the same conversion the second page uses.
			Unit u = (Unit)GlobalConfig.Units[1].Clone();

			this.dgvLayout.Rows.Clear();

			foreach(BaseLayer layer in this.assignedData.WallLayoutTypes[rowIndex].LayoutProps.Layers)
			{
				this.dgvLayout.Rows.Add(new object[] { layer.Name, Util.Round(u.GetDefaultValue(layer.Width), u.DefaultDescription.DecimalPlaces), false });
			}
		}

		/// <summary>
		/// Releases resources.
		/// </summary>
		/// <param name="disposing">True, if all resources shall be released.</param>
		protected override void Dispose(bool disposing)
		{
			if(disposing && (this.components != null))
			{
				this.components.Dispose();
			}

			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WallChangeLayoutWizardPage1));
			this.grpWallType = new System.Windows.Forms.GroupBox();
			this.dgvLayout = new System.Windows.Forms.DataGridView();
			this.clmLayerName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.clmWidth = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.clmLockLayer = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.dgvTargetWalls = new System.Windows.Forms.DataGridView();
			this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.dataGridViewImageColumn1 = new System.Windows.Forms.DataGridViewImageColumn();
			this.grpChooseScope = new System.Windows.Forms.GroupBox();
			this.optCurrentStory = new System.Windows.Forms.RadioButton();
			this.optCurrentFoil = new System.Windows.Forms.RadioButton();
			this.optSelectedWalls = new System.Windows.Forms.RadioButton();
			this.optCurrentBuilding = new System.Windows.Forms.RadioButton();
			this.optBuildings = new System.Windows.Forms.RadioButton();
			this.backgroundWorker = new System.ComponentModel.BackgroundWorker();
			this.grpWallType.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dgvTargetWalls)).BeginInit();
			this.grpChooseScope.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpWallType
			// 
			this.grpWallType.Controls.Add(this.dgvLayout);
			this.grpWallType.Controls.Add(this.dgvTargetWalls);
			resources.ApplyResources(this.grpWallType, "grpWallType");
			this.grpWallType.Name = "grpWallType";
			this.grpWallType.TabStop = false;
			// 
			// dgvLayout
			// 
			this.dgvLayout.AllowUserToAddRows = false;
			this.dgvLayout.AllowUserToDeleteRows = false;
			this.dgvLayout.AllowUserToResizeColumns = false;
			this.dgvLayout.AllowUserToResizeRows = false;
			this.dgvLayout.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
			this.dgvLayout.BackgroundColor = System.Drawing.SystemColors.ControlLight;
			this.dgvLayout.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.dgvLayout.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvLayout.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmLayerName,
            this.clmWidth,
            this.clmLockLayer});
			resources.ApplyResources(this.dgvLayout, "dgvLayout");
			this.dgvLayout.MultiSelect = false;
			this.dgvLayout.Name = "dgvLayout";
			this.dgvLayout.ReadOnly = true;
			this.dgvLayout.RowHeadersVisible = false;
			this.dgvLayout.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.LayerDataGridView_CellClick);
			// 
			// clmLayerName
			// 
			resources.ApplyResources(this.clmLayerName, "clmLayerName");
			this.clmLayerName.Name = "clmLayerName";
			this.clmLayerName.ReadOnly = true;
			// 
			// clmWidth
			// 
			resources.ApplyResources(this.clmWidth, "clmWidth");
			this.clmWidth.Name = "clmWidth";
			this.clmWidth.ReadOnly = true;
			// 
			// clmLockLayer
			// 
			resources.ApplyResources(this.clmLockLayer, "clmLockLayer");
			this.clmLockLayer.Name = "clmLockLayer";
			this.clmLockLayer.ReadOnly = true;
			this.clmLockLayer.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.clmLockLayer.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			// 
			// dgvTargetWalls
			// 
			this.dgvTargetWalls.AllowUserToAddRows = false;
			this.dgvTargetWalls.AllowUserToDeleteRows = false;
			this.dgvTargetWalls.AllowUserToResizeColumns = false;
			this.dgvTargetWalls.AllowUserToResizeRows = false;
			resources.ApplyResources(this.dgvTargetWalls, "dgvTargetWalls");
			this.dgvTargetWalls.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
			this.dgvTargetWalls.BackgroundColor = System.Drawing.SystemColors.ControlLight;
			this.dgvTargetWalls.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.dgvTargetWalls.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvTargetWalls.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dataGridViewTextBoxColumn1,
            this.dataGridViewTextBoxColumn2,
            this.dataGridViewImageColumn1});
			this.dgvTargetWalls.MultiSelect = false;
			this.dgvTargetWalls.Name = "dgvTargetWalls";
			this.dgvTargetWalls.ReadOnly = true;
			this.dgvTargetWalls.RowHeadersVisible = false;
			this.dgvTargetWalls.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvTargetWalls.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.TargetDataGridView_RowEnter);
			// 
			// dataGridViewTextBoxColumn1
			// 
			resources.ApplyResources(this.dataGridViewTextBoxColumn1, "dataGridViewTextBoxColumn1");
			this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
			this.dataGridViewTextBoxColumn1.ReadOnly = true;
			// 
			// dataGridViewTextBoxColumn2
			// 
			resources.ApplyResources(this.dataGridViewTextBoxColumn2, "dataGridViewTextBoxColumn2");
			this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
			this.dataGridViewTextBoxColumn2.ReadOnly = true;
			// 
			// dataGridViewImageColumn1
			// 
			resources.ApplyResources(this.dataGridViewImageColumn1, "dataGridViewImageColumn1");
			this.dataGridViewImageColumn1.Name = "dataGridViewImageColumn1";
			this.dataGridViewImageColumn1.ReadOnly = true;
			this.dataGridViewImageColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.dataGridViewImageColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			// 
			// grpChooseScope
			// 
			this.grpChooseScope.Controls.Add(this.optCurrentStory);
			this.grpChooseScope.Controls.Add(this.optCurrentFoil);
			this.grpChooseScope.Controls.Add(this.optSelectedWalls);
			this.grpChooseScope.Controls.Add(this.optCurrentBuilding);
			this.grpChooseScope.Controls.Add(this.optBuildings);
			resources.ApplyResources(this.grpChooseScope, "grpChooseScope");
			this.grpChooseScope.Name = "grpChooseScope";
			this.grpChooseScope.TabStop = false;
			// 
			// optCurrentStory
			// 
			resources.ApplyResources(this.optCurrentStory, "optCurrentStory");
			this.optCurrentStory.Name = "optCurrentStory";
			this.optCurrentStory.TabStop = true;
			this.optCurrentStory.UseVisualStyleBackColor = true;
			this.optCurrentStory.CheckedChanged += new System.EventHandler(this.OnRadioButton_CheckedChanged);
			// 
			// optCurrentFoil
			// 
			resources.ApplyResources(this.optCurrentFoil, "optCurrentFoil");
			this.optCurrentFoil.Name = "optCurrentFoil";
			this.optCurrentFoil.TabStop = true;
			this.optCurrentFoil.UseVisualStyleBackColor = true;
			this.optCurrentFoil.CheckedChanged += new System.EventHandler(this.OnRadioButton_CheckedChanged);
			// 
			// optSelectedWalls
			// 
			resources.ApplyResources(this.optSelectedWalls, "optSelectedWalls");
			this.optSelectedWalls.Name = "optSelectedWalls";
			this.optSelectedWalls.TabStop = true;
			this.optSelectedWalls.UseVisualStyleBackColor = true;
			this.optSelectedWalls.CheckedChanged += new System.EventHandler(this.OnRadioButton_CheckedChanged);
			// 
			// optCurrentBuilding
			// 
			resources.ApplyResources(this.optCurrentBuilding, "optCurrentBuilding");
			this.optCurrentBuilding.Name = "optCurrentBuilding";
			this.optCurrentBuilding.TabStop = true;
			this.optCurrentBuilding.UseVisualStyleBackColor = true;
			this.optCurrentBuilding.CheckedChanged += new System.EventHandler(this.OnRadioButton_CheckedChanged);
			// 
			// optBuildings
			// 
			resources.ApplyResources(this.optBuildings, "optBuildings");
			this.optBuildings.Name = "optBuildings";
			this.optBuildings.TabStop = true;
			this.optBuildings.UseVisualStyleBackColor = true;
			this.optBuildings.CheckedChanged += new System.EventHandler(this.OnRadioButton_CheckedChanged);
			// 
			// WallChangeLayoutWizardPage1
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.grpChooseScope);
			this.Controls.Add(this.grpWallType);
			this.Name = "WallChangeLayoutWizardPage1";
			this.grpWallType.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dgvTargetWalls)).EndInit();
			this.grpChooseScope.ResumeLayout(false);
			this.grpChooseScope.PerformLayout();
			this.ResumeLayout(false);

		}

		private GroupBox grpWallType;
		/// <summary>
		/// Column 2 is the lock checkbox column handled by LayerDataGridView_CellClick.
		/// </summary>
		private DataGridView dgvLayout;
		/// <summary>
		/// Column 2 holds the preview images created in UpdateDataGrid, which disposes them before
		/// each refill; selection is one full row at a time.
		/// </summary>
		private DataGridView dgvTargetWalls;
		private GroupBox grpChooseScope;
		private RadioButton optCurrentStory;
		private RadioButton optSelectedWalls;
		private RadioButton optCurrentBuilding;
		private RadioButton optBuildings;
		private RadioButton optCurrentFoil;
		private BackgroundWorker backgroundWorker;
		private DataGridViewTextBoxColumn clmLayerName;
		private DataGridViewTextBoxColumn clmWidth;
		private DataGridViewCheckBoxColumn clmLockLayer;
		private DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
		private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
		private DataGridViewImageColumn dataGridViewImageColumn1;

		/// <summary>
		/// Required property for Designer support - do not modify
		/// the contents of this property with the code editor.
		/// </summary>
		private IContainer components = null;

		#endregion
	}
}
