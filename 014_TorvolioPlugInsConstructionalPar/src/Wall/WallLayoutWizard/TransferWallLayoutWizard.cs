/*
 * Shows, as a wizard page, the wall layout types that the bound WallLayoutData computes, and
 * copies layer fill styles from one of them to others. UpdateDialogData syncs the five radio
 * buttons with WallLayoutData.SearchOptions, then OnWallTypeChanged recomputes the walls and
 * refills the wall type grid. Grid row i always stands for WallLayoutTypes[i], and each handler
 * relies on that. Entering a row fills the layer grid and the preview and may change
 * _baseWallLayout, which is the source layout for copying. The copy button pushes the base
 * layout's fill styles into every other checked type whose layers match it by position, name and
 * width.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

// ReSharper disable once CheckNamespace
namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
	/// <summary>
	/// The different search options for the items contained in the DataGridView in the WallLayoutWizard
	/// </summary>
	public enum ItemListSearchOptions
	{
		/// <summary>
		/// Includes wall types in all buildings currently being changed
		/// </summary>
		Buildings,

		/// <summary>
		/// Includes wall types in the current building including Winter and Summer Foil wall types
		/// </summary>
		CurrentBuilding,

		/// <summary>
		/// Includes wall types in the current story of the current building <see cref="BuildingData.CurrentLayerInfo"/>
		/// </summary>
		CurrentStory,

		/// <summary>
		/// Includes wall types in current Winter or Summer Foil story of the current building, <see cref="BuildingData.IsWinterFoil"/>
		/// </summary>
		CurrentFoil,

		/// <summary>
		/// Includes currently selected walls from the drawing
		/// </summary>
		SelectedElements,

		/// <summary>
		/// No items (nothing is transferred)
		/// </summary>
		None
	}
	/// <summary>Provides transfering layer changes between wall types</summary>
	/// CQ 530690 - The form has been updated with new search options, "Current Building Element Types", "Current Story" and "Current Element Type"
	public class TransferWallLayoutWizard : CyWizardPage
	{
		#region CONSTANTS

		/// <summary>
		/// Values follow the order of the four columns added to the wall type grid in
		/// InitializeComponent: check box, type name, thickness, preview image.
		/// </summary>
		private enum WallTypeIndex
		{
			Active = 0,
			WallType = 1,
			Thickness = 2,
			Image = 3
		}

		#endregion

		#region MEMBER VARIABLES

		/// <summary>Used to developed the GUI</summary>
		private ComboBox _comboWallThick;

		private IContainer components;
		private UltraGroupBox _grpActivation;
		private DataGridView _grdWallTypes;
		private ErrorProvider _errorProvider;
		private GroupBox _groupGridWallTypes;
		private BackgroundWorker _backgroundWorker;
		/// <summary>
		/// Column 0 of the wall type grid; each row starts checked, and only checked rows receive
		/// copied fill styles.
		/// </summary>
		private DataGridViewCheckBoxColumn _clmActive;
		private DataGridViewTextBoxColumn _clmWallType;
		private DataGridViewTextBoxColumn _clmWallThickness;
		/// <summary>
		/// Column 3 of the wall type grid; it holds a 100 by 100 preview of each layout.
		/// </summary>
		private DataGridViewImageColumn _clmLayerImage;
		private GroupBox _groupLayer;
		private Button button1;
		private PictureBox _tbLayerPreview;
		private Button _btnCopyToNearEqualLayers;
		private DataGridView _grdLayout;
		private DataGridViewTextBoxColumn _clmLayerName;
		private DataGridViewTextBoxColumn _clmLayerWidth;
		private GroupBox groupBox1;
		private RadioButton _optCurrentStory;
		private RadioButton _optCurrentFoil;
		private RadioButton _optSelectedElements;
		private RadioButton _optCurrentBuilding;
		private RadioButton _optBuildings;

		/// <summary>Provides the wall layout data to go from here</summary>
		private WallLayoutData _wallLayoutData;

		/// <summary>Provides the base layout to convert the selected wall</summary>
		private BaseLayoutProperties _baseWallLayout;

		/// <summary>Index of the current wall layout row</summary>
		private int _currentRow;

		/// <summary>Provides the line selected while clicking on the wall grid</summary>
		private int _lastSelectedIndex;
		#endregion

		#region CONSTRUCTOR AND DESTRUCTOR

		/// <summary>Default constructor</summary>
		public TransferWallLayoutWizard()
		{
			InitializeComponent();
		}

		/// <summary>called at the end of form construction.</summary>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// A page whose Data is not a WallLayoutData returns here, so the base initialization
			// does not run for it.
			_wallLayoutData = Data as WallLayoutData;
			if (_wallLayoutData == null) return;

			base.OnInitDialogPage(sender, e);
		}
		#endregion

		#region DATA EXCHANGE

		/// <summary>Handles dialog data exchange</summary>
		/// <param name="updateDialogData"><c>true</c> if the dialog data is being updated from the related object; <c>false</c> if the dialog is updating the data in the related object</param>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// The base flag is set for the whole exchange, so any nested call made while radio
			// buttons are being set returns NoUpdate without touching the data.
			if (updatingDialogData) return UpdateDialogDataResult.NoUpdate;
			_wallLayoutData = Data as WallLayoutData;
			if (_wallLayoutData == null) return UpdateDialogDataResult.Fail;

			updatingDialogData = true;

			UpdateDialogDataResult result;
			// When true, the radio buttons are read into the data; when false, the data is written
			// into the radio buttons.
			if (updateDialogData)
			{
				// The first checked button in this order wins, and if none is checked the result
				// is SelectedElements, so None is never stored from this branch.
				_wallLayoutData.SearchOptions = _optBuildings.Checked ? ItemListSearchOptions.Buildings :
					_optCurrentBuilding.Checked ? ItemListSearchOptions.CurrentBuilding :
					_optCurrentStory.Checked ? ItemListSearchOptions.CurrentStory :
					_optCurrentFoil.Checked ? ItemListSearchOptions.CurrentFoil : ItemListSearchOptions.SelectedElements;
				// The grid is rebuilt after every exchange, so a changed search option shows its
				// own set of wall types.
				OnWallTypeChanged();
				result = UpdateDialogDataResult.DataValid;
			}
			else
			{
				// Each button is set from an equality test, so a stored value of None leaves all
				// five unchecked.
				_optBuildings.Checked = _wallLayoutData.SearchOptions == ItemListSearchOptions.Buildings;
				_optCurrentBuilding.Checked = _wallLayoutData.SearchOptions == ItemListSearchOptions.CurrentBuilding;
				_optCurrentStory.Checked = _wallLayoutData.SearchOptions == ItemListSearchOptions.CurrentStory;
				_optCurrentFoil.Checked = _wallLayoutData.SearchOptions == ItemListSearchOptions.CurrentFoil;
				_optSelectedElements.Checked = _wallLayoutData.SearchOptions == ItemListSearchOptions.SelectedElements;
				OnWallTypeChanged();
				result = UpdateDialogDataResult.UpdateUI;
			}
			// The flag is cleared only after both the data and the grid are updated, so later
			// exchanges can run again.
			updatingDialogData = false;
			return result;
		}
		#endregion

	#region USER INTERFACE

	/// <summary>Prepares the UI with the wall layout data</summary>
		private void OnWallTypeChanged()
		{
			// The grid and the base layout are reset before recomputing, so no row or base can
			// outlive a changed search option.
			_grdWallTypes.Rows.Clear();
			_baseWallLayout = null;
			_wallLayoutData.ComputeWalls(null);
		  if (_wallLayoutData.WallLayoutTypes.Count > 0)
				{
					foreach (var layout in _wallLayoutData.WallLayoutTypes)
					{
						// Values follow the column order: active flag, type description,
						// thickness, preview. Rows are added in list order, which keeps row i tied
						// to WallLayoutTypes[i].
						_grdWallTypes.Rows.Add(true, BaseWallProperties.GetTypeDescription((int)layout.WallType), layout.Thickness, CreatePreviewImage(layout.LayoutProps));
					}

					if (_grdWallTypes.Rows.Count > 0)
					{
						// The first type becomes the default copy source; with an empty list the
						// base stays null.
						_baseWallLayout = _wallLayoutData.WallLayoutTypes[0].LayoutProps;
					}
				}		
		}

		/// <summary>Creates the preview image of the layout properties</summary>
		public Image CreatePreviewImage(BaseLayoutProperties layout)
		{
			// Uses a fixed 100 by 100 size for the images in the wall type grid.
			return layout.CreatePreviewImage(100, 100, true, 100, 100);
		}

		#endregion

		#region EVENT HANDLING

		/// <summary>Handles the change of the wizard page</summary>
		protected override void OnWizardPageChanged(object sender, EventArgs e)
		{
			// The CheckedChanged events of all five search option buttons are routed to this
			// handler.
			base.OnWizardPageChanged(sender, e);
		}

		/// <summary>Handles the opening of the combo inside the cell</summary>
		private void OnCellBeginEdit(object sender, DataGridViewEditingControlShowingEventArgs e)
		{
			// The as cast yields null when the editing control is not a ComboBox.
			_comboWallThick = e.Control as ComboBox;
		}

		/// <summary>Handles the mouse leaving a cell</summary>
		private void OnCellMouseLeave(object sender, DataGridViewCellEventArgs e)
		{
		}

		/// <summary>Fills the layer grid and the preview with the layout of the entered wall type row</summary>
		private void OnRowEnter(object sender, DataGridViewCellEventArgs e)
		{
			// Rebuilds the layer grid from the layout at the same index as the entered wall type
			// row.
			_grdLayout.Rows.Clear();

			// When that layout has no layers the loop body never runs, so the base layout, the row
			// indices and the preview all keep their earlier values.
			foreach (var layerProp in _wallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps.Layers)
			{
				_grdLayout.Rows.Add(layerProp.Name, layerProp.Width, Resources.Strings.strChange2DRep);
				// The cell is looked up only when the layer grid has a third column; with the two
				// designer columns this is null.
				var cell = _grdLayout.Columns.Count > 2 ? _grdLayout.Rows[_grdLayout.Rows.Count - 1].Cells[2] as DataGridViewButtonCell : null;
				if (cell != null) cell.Value = Resources.Strings.strChange2DRep;

				// Entering through column 0 (the check box) keeps the current base unless none
				// exists yet, so ticking a row does not change the copy source.
				if (e.ColumnIndex != 0 || _baseWallLayout == null) _baseWallLayout = _wallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps;
				// The earlier row is kept so OnLayoutCellClicked can restore the selection after a
				// check box click.
				_lastSelectedIndex = _currentRow;
				if (e.ColumnIndex != 0) _currentRow = e.RowIndex;
				// The old image is disposed only after the PictureBox holds the new one, and the
				// preview is drawn at the box's own size.
				var oldPreview = _tbLayerPreview.Image;
				_tbLayerPreview.Image = _baseWallLayout.CreatePreviewImage(_tbLayerPreview.Width, _tbLayerPreview.Height, true, _tbLayerPreview.Width, _tbLayerPreview.Height);
				if (oldPreview != null) oldPreview.Dispose();
			}
		}

		/// <summary>Handles the layer color icon clicked on the grid</summary>
		private void OnCellClicked(object sender, DataGridViewCellEventArgs e)
		{
			if (_wallLayoutData == null) return;

			//No action if user has not select a row
			if (_grdWallTypes.CurrentRow == null) return;

			var changedLayout = _wallLayoutData.WallLayoutTypes[_grdWallTypes.CurrentRow.Index].LayoutProps;

			//We are on top of the style column
			if (e.ColumnIndex == 2 && changedLayout.Layers.Count > e.RowIndex && e.RowIndex > -1 && (changedLayout.Materials[e.RowIndex].FillStyle).ShowDialog() == DialogResult.OK)
			{
				var imageCell = _grdWallTypes.CurrentRow.Cells[2] as DataGridViewImageCell;
				if (imageCell != null)
				{
					imageCell.Value = null;
					imageCell.Value = CreatePreviewImage(changedLayout);
				}
			}
		}

		/// <summary>Handles the layer color icon clicked on the grid</summary>
		private void OnLayoutCellClicked(object sender, DataGridViewCellEventArgs e)
		{
			// Header clicks report a RowIndex of -1 and end here.
			if (_wallLayoutData == null || e.RowIndex < 0) return;

			//No action if user has not select a row
			if (_grdLayout.CurrentRow == null) return;

			// The clicked row index picks the layout, using the row to type mapping.
			var changedLayout = _wallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps;

			//We are on top of the style column
			if (e.ColumnIndex == 3 && changedLayout.Layers.Count == 1 && e.RowIndex > -1)
			{
				// Only an OK result from the layout dialog leads to a new preview in the cell.
				if ((_wallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps).ShowDialog() == DialogResult.OK)
				{
					var imageCell = _grdWallTypes.CurrentRow.Cells[3] as DataGridViewImageCell;
					if (imageCell != null)
					{
						imageCell.Value = null;
						imageCell.Value = CreatePreviewImage(changedLayout);
					}
				}
			}
			else if (e.ColumnIndex == 0)
			{
				// The grid and the column are read-only, so a click never edits the check box; it
				// is toggled here instead.
				var cell = _grdWallTypes.Rows[e.RowIndex].Cells[e.ColumnIndex] as DataGridViewCheckBoxCell;

				if (cell != null)
				{
					// The cast holds because every row is added with a bool in column 0.
					cell.Value = !(bool)cell.Value;
				}

				// Restores the highlight to the earlier row. For example, with row 0 current, a
				// click on row 2's check box first runs OnRowEnter with column 0, setting
				// _lastSelectedIndex to 0 and keeping _currentRow at 0. This handler then toggles
				// row 2 and selects row 0 again.
				_grdWallTypes.ClearSelection();
				_grdWallTypes.Rows[_lastSelectedIndex].Selected = true;
			}
		}

		///<summary>Handles the click on this button and copies the changes made in the wall</summary>
		private void OnCopyToNearLayerClicked(object sender, EventArgs e)
		{
			for (int i = 0; i < _wallLayoutData.WallLayoutTypes.Count; i++)
			{
				var layout = _wallLayoutData.WallLayoutTypes[i];

				if (!ReferenceEquals(_baseWallLayout, layout.LayoutProps))
				{
					var state = _grdWallTypes.Rows[i].Cells[0] as DataGridViewCheckBoxCell;

					//Check the checkbox
					if (state == null || (bool)state.Value)
					{
						//checking for similar layers 
						if (layout.LayoutProps.Layers.Count == _baseWallLayout.Layers.Count)
						{
							bool hasTheSameLayers = true;
							for (int j = 0; j < layout.LayoutProps.Layers.Count; j++)
							{
								if (!layout.LayoutProps.Layers[j].Name.Equals(_baseWallLayout.Layers[j].Name, StringComparison.OrdinalIgnoreCase))
								{
									hasTheSameLayers = false;
									break;
								}
							}

							//Copy the materials
							if (hasTheSameLayers)
							{
								for (int j = 0; j < layout.LayoutProps.Materials.Count; j++)
								{
									if (_baseWallLayout.Materials.Count > j)
									{
										layout.LayoutProps.Materials[j].FillStyle.CopyValuesFrom(_baseWallLayout.Materials[j].FillStyle);
									}
								}
							}
						}
						var imageCell = _grdWallTypes.Rows[i].Cells[3] as DataGridViewImageCell;
						if (imageCell != null)
						{
							imageCell.Value = null;
							imageCell.Value = CreatePreviewImage(layout.LayoutProps);
						}
			    }
			  }
			}
		}

		/// <summary>Error handling.</summary>
		private void OnCellSelectedDataError(object sender, DataGridViewDataErrorEventArgs e)
		{
		}

		/// <summary>Copy to the layers with the same name</summary>
		private void OnCopyToNearestTypes(object sender, EventArgs eventArgs)
		{
			for (int i = 0; i < _wallLayoutData.WallLayoutTypes.Count; i++)
			{
				var layout = _wallLayoutData.WallLayoutTypes[i];

				if (!ReferenceEquals(_baseWallLayout, layout.LayoutProps))
				{
					var state = _grdWallTypes.Rows[i].Cells[0] as DataGridViewCheckBoxCell;

					//Check the checkbox
					if (state == null || (bool)state.Value)
					{
						//check to see if there are names that are like what we have
						for (int j = 0; j < _baseWallLayout.Layers.Count; j++)
						{
							var itemLayer = _baseWallLayout.Layers[j];

							for (int k = 0; k < layout.LayoutProps.Layers.Count; k++)
							{
								var modifiedLayostProp = layout.LayoutProps;
								if (modifiedLayostProp.Layers[k].Name.Equals(itemLayer.Name, StringComparison.OrdinalIgnoreCase))
								{
									modifiedLayostProp.Materials[k].FillStyle.CopyValuesFrom(_baseWallLayout.Materials[j].FillStyle);
									var imageCell = _grdWallTypes.Rows[i].Cells[3] as DataGridViewImageCell;
									if (imageCell != null)
									{
										imageCell.Value = null;
										imageCell.Value = CreatePreviewImage(layout.LayoutProps);
									}
								}
							}
						}
					}
				}
			}
		}

			/// <summary>Copy to the similar layers with same name and equal widths</summary>
			private void OnCopyToNearEqualLayers(object sender, EventArgs eventArgs)
		{
			// Loops over every type by index, reading the row at the same index for its check box.
			for (int i = 0; i < _wallLayoutData.WallLayoutTypes.Count; i++)
			{
				var layout = _wallLayoutData.WallLayoutTypes[i];

				// The base layout is skipped by reference, so it is never copied onto itself.
				if (!ReferenceEquals(_baseWallLayout, layout.LayoutProps))
				{
					var state = _grdWallTypes.Rows[i].Cells[0] as DataGridViewCheckBoxCell;

					//Check the checkbox
					if (state == null || (bool)state.Value)
					{
						//checking for similar layers 
						if (layout.LayoutProps.Layers.Count == _baseWallLayout.Layers.Count)
						{
							// Layers are matched position by position and never by searching for a
							// name.
							for (int j = 0; j < layout.LayoutProps.Layers.Count; j++)
							{
								var itemLayer = layout.LayoutProps.Layers[j];

								// A layer matches when its name equals the base layer's name
								// ignoring case and the two widths differ by less than 1e-05. For
								// example, base [Brick 0.24, Plaster 0.015] against [brick 0.24,
								// Insulation 0.015] copies only index 0.
								if (itemLayer.Name.Equals(_baseWallLayout.Layers[j].Name, StringComparison.OrdinalIgnoreCase) &&
												Math.Abs(itemLayer.Width - _baseWallLayout.Layers[j].Width) < 1e-05)
								{
									// Copies by the same index into Materials, so each layout's
									// materials must line up with its layers.
									layout.LayoutProps.Materials[j].FillStyle.CopyValuesFrom(_baseWallLayout.Materials[j].FillStyle);
								}
							}
						}
					}
				}
			}
		}
		#endregion

		/// <summary>Frees any unmanaged resources used by this controller.</summary>
		protected override void Dispose(bool disposing)
		{
			// The components container owns the error provider, so disposing it here releases that
			// provider together with the page.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region InitializeComponent

		/// <summary>These methods initializes the components and GUI in the dialog</summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TransferWallLayoutWizard));
			this._grpActivation = new Infragistics.Win.Misc.UltraGroupBox();
			this._groupLayer = new System.Windows.Forms.GroupBox();
			this.button1 = new System.Windows.Forms.Button();
			this._tbLayerPreview = new System.Windows.Forms.PictureBox();
			this._btnCopyToNearEqualLayers = new System.Windows.Forms.Button();
			this._grdLayout = new System.Windows.Forms.DataGridView();
			this._clmLayerName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._clmLayerWidth = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._groupGridWallTypes = new System.Windows.Forms.GroupBox();
			this._grdWallTypes = new System.Windows.Forms.DataGridView();
			this._clmActive = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this._clmWallType = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._clmWallThickness = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._clmLayerImage = new System.Windows.Forms.DataGridViewImageColumn();
			this._errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
			this._backgroundWorker = new System.ComponentModel.BackgroundWorker();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this._optCurrentStory = new System.Windows.Forms.RadioButton();
			this._optCurrentFoil = new System.Windows.Forms.RadioButton();
			this._optSelectedElements = new System.Windows.Forms.RadioButton();
			this._optCurrentBuilding = new System.Windows.Forms.RadioButton();
			this._optBuildings = new System.Windows.Forms.RadioButton();
			((System.ComponentModel.ISupportInitialize)(this._grpActivation)).BeginInit();
			this._grpActivation.SuspendLayout();
			this._groupLayer.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this._tbLayerPreview)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this._grdLayout)).BeginInit();
			this._groupGridWallTypes.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this._grdWallTypes)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this._errorProvider)).BeginInit();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpActivation
			// 
			this._grpActivation.Controls.Add(this._groupLayer);
			this._grpActivation.Controls.Add(this._groupGridWallTypes);
			resources.ApplyResources(this._grpActivation, "grpActivation");
			this._grpActivation.Name = "grpActivation";
			// 
			// grpLayer
			// 
			this._groupLayer.Controls.Add(this.button1);
			this._groupLayer.Controls.Add(this._tbLayerPreview);
			this._groupLayer.Controls.Add(this._btnCopyToNearEqualLayers);
			this._groupLayer.Controls.Add(this._grdLayout);
			resources.ApplyResources(this._groupLayer, "grpLayer");
			this._groupLayer.Name = "grpLayer";
			this._groupLayer.TabStop = false;
			// 
			// button1
			// 
			resources.ApplyResources(this.button1, "button1");
			this.button1.Name = "button1";
			this.button1.UseVisualStyleBackColor = true;
			// 
			// pbLayerPreview
			// 
			resources.ApplyResources(this._tbLayerPreview, "pbLayerPreview");
			this._tbLayerPreview.Name = "pbLayerPreview";
			this._tbLayerPreview.TabStop = false;
			// 
			// btnCopyToNearEqualLayers
			// 
			resources.ApplyResources(this._btnCopyToNearEqualLayers, "btnCopyToNearEqualLayers");
			this._btnCopyToNearEqualLayers.Name = "btnCopyToNearEqualLayers";
			this._btnCopyToNearEqualLayers.UseVisualStyleBackColor = true;
			this._btnCopyToNearEqualLayers.Click += new System.EventHandler(this.OnCopyToNearEqualLayers);
			// 
			// dgvLayout
			// 
			this._grdLayout.AllowUserToAddRows = false;
			this._grdLayout.AllowUserToDeleteRows = false;
			this._grdLayout.AllowUserToResizeColumns = false;
			this._grdLayout.AllowUserToResizeRows = false;
			this._grdLayout.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
			this._grdLayout.BackgroundColor = System.Drawing.SystemColors.ControlLight;
			this._grdLayout.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this._grdLayout.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this._grdLayout.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this._clmLayerName,
            this._clmLayerWidth});
			resources.ApplyResources(this._grdLayout, "dgvLayout");
			this._grdLayout.MultiSelect = false;
			this._grdLayout.Name = "dgvLayout";
			this._grdLayout.ReadOnly = true;
			this._grdLayout.RowHeadersVisible = false;
			// 
			// clmLayerName
			// 
			resources.ApplyResources(this._clmLayerName, "clmLayerName");
			this._clmLayerName.Name = "clmLayerName";
			this._clmLayerName.ReadOnly = true;
			// 
			// clmWidth
			// 
			resources.ApplyResources(this._clmLayerWidth, "clmWidth");
			this._clmLayerWidth.Name = "clmWidth";
			this._clmLayerWidth.ReadOnly = true;
			// 
			// groupGridWallTypes
			// 
			this._groupGridWallTypes.Controls.Add(this._grdWallTypes);
			resources.ApplyResources(this._groupGridWallTypes, "groupGridWallTypes");
			this._groupGridWallTypes.Name = "groupGridWallTypes";
			this._groupGridWallTypes.TabStop = false;
			// 
			// dgvWallTypes
			// 
			this._grdWallTypes.AllowUserToAddRows = false;
			this._grdWallTypes.AllowUserToDeleteRows = false;
			this._grdWallTypes.AllowUserToResizeColumns = false;
			this._grdWallTypes.AllowUserToResizeRows = false;
			resources.ApplyResources(this._grdWallTypes, "dgvWallTypes");
			this._grdWallTypes.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
			this._grdWallTypes.BackgroundColor = System.Drawing.SystemColors.ControlLight;
			this._grdWallTypes.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this._grdWallTypes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this._grdWallTypes.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this._clmActive,
            this._clmWallType,
            this._clmWallThickness,
            this._clmLayerImage});
			this._grdWallTypes.MultiSelect = false;
			this._grdWallTypes.Name = "dgvWallTypes";
			this._grdWallTypes.ReadOnly = true;
			this._grdWallTypes.RowHeadersVisible = false;
			this._grdWallTypes.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnLayoutCellClicked);
			this._grdWallTypes.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnCellMouseLeave);
			this._grdWallTypes.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.OnCellSelectedDataError);
			this._grdWallTypes.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.OnCellBeginEdit);
			this._grdWallTypes.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnRowEnter);
			// 
			// clmActive
			// 
			resources.ApplyResources(this._clmActive, "clmActive");
			this._clmActive.Name = "clmActive";
			this._clmActive.ReadOnly = true;
			this._clmActive.Resizable = System.Windows.Forms.DataGridViewTriState.False;
			this._clmActive.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			// 
			// clmWallType
			// 
			resources.ApplyResources(this._clmWallType, "clmWallType");
			this._clmWallType.Name = "clmWallType";
			this._clmWallType.ReadOnly = true;
			// 
			// clmWallThickness
			// 
			resources.ApplyResources(this._clmWallThickness, "clmWallThickness");
			this._clmWallThickness.Name = "clmWallThickness";
			this._clmWallThickness.ReadOnly = true;
			// 
			// clmLayerImage
			// 
			resources.ApplyResources(this._clmLayerImage, "clmLayerImage");
			this._clmLayerImage.Name = "clmLayerImage";
			this._clmLayerImage.ReadOnly = true;
			this._clmLayerImage.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this._clmLayerImage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			// 
			// _errorProvider
			// 
			this._errorProvider.ContainerControl = this;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this._optCurrentStory);
			this.groupBox1.Controls.Add(this._optCurrentFoil);
			this.groupBox1.Controls.Add(this._optSelectedElements);
			this.groupBox1.Controls.Add(this._optCurrentBuilding);
			this.groupBox1.Controls.Add(this._optBuildings);
			resources.ApplyResources(this.groupBox1, "groupBox1");
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.TabStop = false;
			// 
			// optCurrentStory
			// 
			resources.ApplyResources(this._optCurrentStory, "optCurrentStory");
			this._optCurrentStory.Name = "optCurrentStory";
			this._optCurrentStory.TabStop = true;
			this._optCurrentStory.UseVisualStyleBackColor = true;
			this._optCurrentStory.CheckedChanged += new System.EventHandler(this.OnWizardPageChanged);
			// 
			// optCurrentFoil
			// 
			resources.ApplyResources(this._optCurrentFoil, "optCurrentFoil");
			this._optCurrentFoil.Name = "optCurrentFoil";
			this._optCurrentFoil.TabStop = true;
			this._optCurrentFoil.UseVisualStyleBackColor = true;
			this._optCurrentFoil.CheckedChanged += new System.EventHandler(this.OnWizardPageChanged);
			// 
			// optSelectedWalls
			// 
			resources.ApplyResources(this._optSelectedElements, "optSelectedWalls");
			this._optSelectedElements.Name = "optSelectedWalls";
			this._optSelectedElements.TabStop = true;
			this._optSelectedElements.UseVisualStyleBackColor = true;
			this._optSelectedElements.CheckedChanged += new System.EventHandler(this.OnWizardPageChanged);
			// 
			// optCurrentBuilding
			// 
			resources.ApplyResources(this._optCurrentBuilding, "optCurrentBuilding");
			this._optCurrentBuilding.Name = "optCurrentBuilding";
			this._optCurrentBuilding.TabStop = true;
			this._optCurrentBuilding.UseVisualStyleBackColor = true;
			this._optCurrentBuilding.CheckedChanged += new System.EventHandler(this.OnWizardPageChanged);
			// 
			// optBuildings
			// 
			resources.ApplyResources(this._optBuildings, "optBuildings");
			this._optBuildings.Name = "optBuildings";
			this._optBuildings.TabStop = true;
			this._optBuildings.UseVisualStyleBackColor = true;
			this._optBuildings.CheckedChanged += new System.EventHandler(this.OnWizardPageChanged);
			// 
			// TransferWallLayoutWizard
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this._grpActivation);
			this.Name = "TransferWallLayoutWizard";
			((System.ComponentModel.ISupportInitialize)(this._grpActivation)).EndInit();
			this._grpActivation.ResumeLayout(false);
			this._groupLayer.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this._tbLayerPreview)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this._grdLayout)).EndInit();
			this._groupGridWallTypes.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this._grdWallTypes)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this._errorProvider)).EndInit();
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
