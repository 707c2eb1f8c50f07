/*
 * Wizard page that lists the wall layout types of a WallLayoutData and lets the user edit the fill
 * styles of their layers. UpdateDialogData copies the scope between the radio buttons and
 * SearchOptions in either direction. ComputeWallTypesInGrid then recomputes the walls, fills
 * dgvWallTypes with one row per type and shows type 0's layers in dgvLayout. Entering a type row
 * refills dgvLayout and makes that type current, and clicking a layer's button or a single-layer
 * type's image opens the fill style dialog and redraws the previews. The two copy handlers push
 * the current type's fill styles onto other types with matching layer names, relying on grid row i
 * standing for WallLayoutTypes[i].
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.ConstructionalParts.Resources;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    /// <summary>
    /// Seite zum Bearbeiten von Wand-Layout-Typen
    /// </summary>
    public class WallEditLayoutWizardPage : CyWizardPage
    {
        #region fields

        // enum used to access the columns of a wall type data row
        private enum WallTypeIndex {WallType=0, Thickness = 1, Image = 2};
        /// <summary>
        /// Display unit for layer widths in dgvLayout_RowEnter, cloned from GlobalConfig.Units[1];
        /// ComputeLayerGridData makes its own local clone of the same entry.
        /// </summary>
        private Unit unit = (Unit)GlobalConfig.Units[1].Clone();

        // for comboboxes in the grid, this field handle the current represented combox
        ComboBox cb;
        /// <summary>
        /// the wall layout data of this page, taken from Data on init and on update
        /// </summary>
        internal WallLayoutData WallLayoutData;

	    /// <summary>
	    /// Der aktuell gewählte Layout-Typ.
	    /// </summary>
        private BaseLayoutProperties CurrentLayoutProperties;
        /// <summary>
        /// Position of CurrentLayoutProperties in WallLayoutData.WallLayoutTypes, and so the
        /// dgvWallTypes row that shows it. It is reset to 0 on every rebuild and set to the entered
        /// row in dgvLayout_RowEnter.
        /// </summary>
        internal int CurrentLayoutPropertiesIndex;

	    #endregion

	    #region constructor

	    /// <summary>
	    /// Initialisiert eine neue Instanz der WallEditLayoutWizardPage-Klasse.
	    /// </summary>
        public WallEditLayoutWizardPage()
		    : base()
	    {
		    InitializeComponent();

            // The foreach casts every child of grpChooseScope to RadioButton, so any other control
            // added to that group throws InvalidCastException here. A change on any scope button
            // is passed on through OnWizardPageChanged.
            foreach (RadioButton childControl in grpChooseScope.Controls)
            {
                childControl.CheckedChanged += OnWizardPageChanged;
            }

	    }

	    #endregion

	    #region methods

        /// <summary>
        /// Base initialisation is skipped entirely when Data is not a WallLayoutData.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            ////queried data
            WallLayoutData = Data as WallLayoutData;
            if (WallLayoutData == null)
                return;

            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
		    ////is in from update dialog Data
		    if(updatingDialogData)
			    return UpdateDialogDataResult.NoChanges;

            ////queried data
            WallLayoutData = Data as WallLayoutData;
            if (WallLayoutData == null)
                return UpdateDialogDataResult.NoData;

            // The flag stays set until just before returning. Any call that arrives while this
            // method checks radio buttons or rebuilds the grids therefore returns NoChanges
            // instead of running again.
            updatingDialogData = true;

            UpdateDialogDataResult res;
		    // True copies the page into the data. The nested conditional takes the first checked
		    // button in the order Buildings, CurrentBuilding, CurrentStory, CurrentFoil, so the
		    // cast depends on the enum numbering those 0 to 3.
		    if(updateDialogData)
		    {
			    ////switch by radiobutton checked state, default index is selected walls, which is 4
                WallLayoutData.SearchOptions = (ItemListSearchOptions)(rboBuildings.Checked ? 0 : rboCurrentBuilding.Checked ? 1 : rboCurrentStory.Checked ? 2 : rboCurrentFoil.Checked ? 3 : 4);

			    ComputeWallTypesInGrid();
			    res = UpdateDialogDataResult.Data;
		    }

		    else
		    {
			    ////set radiobutton checked state from the data
			    rboBuildings.Checked = WallLayoutData.SearchOptions == ItemListSearchOptions.Buildings;
                // False copies the data into the page. Each button is set from its own comparison,
                // so exactly one ends up checked when SearchOptions holds one of these five
                // values, and none is checked otherwise.
                rboCurrentBuilding.Checked = WallLayoutData.SearchOptions == ItemListSearchOptions.CurrentBuilding;
                rboCurrentStory.Checked = WallLayoutData.SearchOptions == ItemListSearchOptions.CurrentStory;
                rboCurrentFoil.Checked = WallLayoutData.SearchOptions == ItemListSearchOptions.CurrentFoil;
                rboSelectedWalls.Checked = WallLayoutData.SearchOptions == ItemListSearchOptions.SelectedElements;

			    ComputeWallTypesInGrid();
			    res = UpdateDialogDataResult.Dialog;
		    }

		    updatingDialogData = false;
		    return res;
	    }

        /// <summary>
        /// Rebuilds dgvWallTypes from WallLayoutData and shows type 0's layers. The first call,
        /// recognised by CurrentLayoutProperties still being null, also decides whether the
        /// selected-walls scope is offered.
        /// </summary>
        private void ComputeWallTypesInGrid()
        {
            dgvWallTypes.Rows.Clear();

            // With null WallLayoutData, this call and the count test below are both skipped, since
            // the null-conditional yields null and null > 0 is false. The type grid then stays
            // empty and dgvLayout keeps its old rows.
            WallLayoutData?.ComputeWalls(null);

            //Clear and rebuild dataGrid
            if (WallLayoutData?.WallLayoutTypes.Count > 0)
            {
                foreach (var wallLayoutType in WallLayoutData.WallLayoutTypes)
                {
                    // Cells follow WallTypeIndex: description, raw Thickness (not converted
                    // through a unit, unlike layer widths) and a preview image, so row i stands
                    // for WallLayoutTypes[i].
                    dgvWallTypes.Rows.Add(BaseWallProperties.GetTypeDescription((int)wallLayoutType.WallType), wallLayoutType.Thickness, CreatePreviewImage(wallLayoutType.LayoutProps));
                }

                // through to set initial layer
                if (dgvWallTypes.Rows.Count > 0)
                {
                    // set the current layer
                    bool isNull = CurrentLayoutProperties == null;
                    // Type 0 is taken as current whenever the list is rebuilt; the layer grid
                    // below follows it.
                    CurrentLayoutProperties = WallLayoutData.WallLayoutTypes[0].LayoutProps;
                    ////when page is initialized, disable search option selection if there are no selected walls
                    if (isNull)
                    {
                        // Starts disabled and is enabled by the first selected object that is a
                        // wall, is neither a strip foundation nor a bearer, and is not the owner
                        // of type 0's layout properties. With nothing selected it stays disabled.
                        rboSelectedWalls.Enabled = false;
                        foreach (IBaseObject loop in Torvolio.CyCore.Application.ActiveDocument.SelectedObjects)
                        {
                            if (loop is CaltaRa.Elements.BaseWall && !(loop is CaltaRa.Elements.BaseStripFoundation) && !(loop is CaltaRa.Elements.BaseBearer) && loop != WallLayoutData.WallLayoutTypes[0].LayoutProps.Parent)
                            {
                                rboSelectedWalls.Enabled = true;
                                break;
                            }
                        }
                    }
                }

                //set grid selection
                dgvWallTypes.Rows[0].Selected = true;
                // Row 0 is selected and type 0 is current, so the layer grid shows type 0.
                CurrentLayoutPropertiesIndex = 0;
                ComputeLayerGridData(CurrentLayoutPropertiesIndex);
            }
        }

	    /// <summary>
	    /// Baut die Layerdaten im DataGridView zusammen.
	    /// </summary>
	    /// <param name="index">Der Index</param>
        private void ComputeLayerGridData(int index)
        {
            //normal clear
            dgvLayout.Rows.Clear();

            // Shadows the unit field with a fresh clone of the same entry.
            var unit = (Unit)GlobalConfig.Units[1].Clone();
	        // index must be a valid position in WallLayoutTypes.
	        foreach(CaltaRa.Elements.BaseLayer layer in WallLayoutData.WallLayoutTypes[index].LayoutProps.Layers)
            {
                // The width is converted to the unit's default value and rounded to its
                // DecimalPlaces, so with two places a converted 0.1749 shows as 0.17.
                dgvLayout.Rows.Add(layer.Name, CyMath.Util.Round(unit.GetDefaultValue(layer.Width), unit.DefaultDescription.DecimalPlaces), Strings.strChange2DRep);
                ((DataGridViewButtonCell)dgvLayout.Rows[dgvLayout.Rows.Count - 1].Cells[2]).Value = Strings.strChange2DRep;
            }
        }

        /// <summary>
        /// Erstellt ein Bild eines Wand Layouts.
        /// </summary>
        /// <param name="layout">Das Layout, zu dem ein Preview-Bild erstellt werden soll.</param>
        /// <returns>Liefert das Bild als System.Drawing.Image.</returns>
        public System.Drawing.Image CreatePreviewImage(BaseLayoutProperties layout)
        {
            // Passes 100 where the pbLayerPreview calls pass that box's Width and Height, so grid
            // images have a fixed size.
            return layout.CreatePreviewImage(100, 100, true, 100, 100);
        }

        /// <summary>
        /// reference of cb
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvWallTypes_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            // Null whenever the editing control is not a ComboBox.
            cb = e.Control as ComboBox;
        }

        /// <summary>
        /// Wired to dgvWallTypes.CellMouseLeave in InitializeComponent despite its name; it has no
        /// body.
        /// </summary>
        private void dgvLayout_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {

	    }

        /// <summary>
        /// fills the layer grid for the entered wall type
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvLayout_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            // Wired to dgvWallTypes.RowEnter, so e.RowIndex is a wall type row and indexes
            // WallLayoutTypes directly; widths use the unit field.
            dgvLayout.Rows.Clear();
            foreach (CaltaRa.Elements.BaseLayer layer in WallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps.Layers)
            {
                dgvLayout.Rows.Add(layer.Name,(CyMath.Util.Round(unit.GetDefaultValue(layer.Width), unit.DefaultDescription.DecimalPlaces)), Strings.strChange2DRep);
                ((DataGridViewButtonCell)dgvLayout.Rows[dgvLayout.Rows.Count - 1].Cells[2]).Value = Strings.strChange2DRep;

                ////after a new grid data row is build, get current setting of wall type thickness and layer image 
                CurrentLayoutProperties = WallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps;
                // These assignments and the preview update sit inside the layer loop. A type with
                // no layers therefore leaves CurrentLayoutProperties, its index and pbLayerPreview
                // on the previous type while dgvLayout is emptied.
                CurrentLayoutPropertiesIndex = e.RowIndex;

                ////update the preview image
                pbLayerPreview.Image = CurrentLayoutProperties.CreatePreviewImage(pbLayerPreview.Width, pbLayerPreview.Height, true, pbLayerPreview.Width, pbLayerPreview.Height);
		    }
	    }

        /// <summary>
        /// Ereignis ausgelöst beim Zellenklick im dgvLayout
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvLayout_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            //// only if the grid data are initialized
            if (WallLayoutData == null || dgvWallTypes.CurrentRow == null)
                return;

            ////with current material of the foil fill the layout of this wall and update this wall
            var layout = WallLayoutData.WallLayoutTypes[dgvWallTypes.CurrentRow.Index].LayoutProps;

            ////click on a fill style button opens the corresponding UI
            if (e.ColumnIndex == 2 && layout.Layers.Count > e.RowIndex && e.RowIndex > -1)
            {
                // e.RowIndex is a layer row and also indexes Materials, so materials are taken to
                // line up with layers one to one. Only OK from the fill style dialog refreshes the
                // previews.
                if (((CyDialogData)layout.Materials[e.RowIndex].FillStyle).ShowDialog() ==
                     DialogResult.OK)
                {
                    //// current wall Set null to trigger the update of the image cell
                    DataGridViewImageCell dc = dgvWallTypes.CurrentRow.Cells[2] as DataGridViewImageCell;
                    if (dc != null)
                    {
                        dc.Value = null;
                        dc.Value = CreatePreviewImage(layout);
                        pbLayerPreview.Image = layout.CreatePreviewImage(pbLayerPreview.Width, pbLayerPreview.Height, true, pbLayerPreview.Width, pbLayerPreview.Height);
                    }
                }
            }
        }

        //for a click on a cell of the wall type grid
        private void dgvWallTypes_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            ////only if the grid data are initialized
            if (WallLayoutData == null || dgvLayout.CurrentRow == null || e.RowIndex < 0)
                return;

            ////with current material of the foil fill the layout of this wall and update this wall
            var layout = WallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps;

            ////click on a fill style button opens the corresponding UI
            if (e.ColumnIndex == 2 && layout.Layers.Count == 1 && e.RowIndex > -1)
            {
                // Column 2 is the image column. Only a type with exactly one layer opens its
                // single fill style here, so multi-layer types are edited through dgvLayout's
                // buttons. The early return also requires dgvLayout to have a current row.
                if (((CyDialogData)this.WallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps.Materials[0].FillStyle).ShowDialog() ==
                     DialogResult.OK)
                {
                    ////current wall Set null to trigger the update of the image cell
                    DataGridViewImageCell dc = dgvWallTypes.CurrentRow.Cells[2] as DataGridViewImageCell;
                    if (dc != null)
                    {
                        dc.Value = null;
                        dc.Value = CreatePreviewImage(layout);
                        pbLayerPreview.Image = layout.CreatePreviewImage(pbLayerPreview.Width, pbLayerPreview.Height, true, pbLayerPreview.Width, pbLayerPreview.Height);
                    }
                }
            }
        }

        /// <summary>
        /// actions on event click button copy to near equal layers
        /// per click you can copy and paste layer signature to all near equal layers
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCopyToNearEqualLayers_Click(object sender, EventArgs e)
        {
            // Copies the current type's fill styles to every other type whose layer names equal
            // its own in the same order, ignoring case. With current layers Brick, Plaster, a type
            // with brick, PLASTER matches, but Plaster, Brick or Brick, Plaster, Insulation does
            // not.
            for (int i = 0; i < WallLayoutData.WallLayoutTypes.Count; ++i)
            {
                var loop = WallLayoutData.WallLayoutTypes[i];
                // Compared by reference, so only the current type's own object is skipped.
                if (CurrentLayoutProperties != loop.LayoutProps)
                {
                    if (loop.LayoutProps.Layers.Count == CurrentLayoutProperties.Layers.Count)
                    {
                        var matching = true;
                        for (int j = 0; j < loop.LayoutProps.Layers.Count; ++j)
                        {
                            if (!loop.LayoutProps.Layers[j].Name.Equals(CurrentLayoutProperties.Layers[j].Name,
                                                                        StringComparison.OrdinalIgnoreCase))
                            {
                                matching = false;
                                break;
                            }
                        }

                        if (matching)
                        {
                            // Materials are paired by index, and the count check stops at the
                            // current type's count if the other type holds more materials.
                            for (int j = 0; j < loop.LayoutProps.Materials.Count; ++j)
                            {
                                if (CurrentLayoutProperties.Materials.Count > j)
                                    ((CyDialogData)loop.LayoutProps.Materials[j].FillStyle).CopyValuesFrom((CyDialogData)CurrentLayoutProperties.Materials[j].FillStyle);
                            }
                        }
                    }

                    // This runs for every other type, matched or not, so each such row's image is
                    // redrawn.
                    var image = dgvWallTypes.Rows[i].Cells[2] as DataGridViewImageCell;
                    if (image != null)
                    {
                        image.Value = (Image)null;
                        image.Value = CreatePreviewImage(loop.LayoutProps);
                    }
                }
            }
        }

        /// <summary>
        /// ignore if there are errors while filling the grid
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvWallTypes_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        //actions on event click copy pattern to all layers of the slot
        private void btLayersNear_Click(object sender, EventArgs e)
        {
            //for each Layout
            for (int i = 0; i < WallLayoutData.WallLayoutTypes.Count; ++i)
            {
                // Unlike the button above, order and count don't matter here: each current layer
                // is looked up by name, ignoring case, in every other type. With current Brick,
                // Plaster and another type Plaster, Insulation, Brick, that type's material 0 gets
                // Plaster's style, material 2 gets Brick's, and material 1 is left unchanged.
                var loop = WallLayoutData.WallLayoutTypes[i];

                //only do this if it is not the current one
                if (CurrentLayoutProperties != loop.LayoutProps)
                {
                    //for all layers of the slot
                    for (int j = 0; j < CurrentLayoutProperties.Layers.Count; ++j)
                    {
                        // If several current layers share a name, the later one's style overwrites
                        // the earlier one on each matching target layer.
                        var current = CurrentLayoutProperties.Layers[j];

                        //compare to the loop layers
                        for (int k = 0; k < loop.LayoutProps.Layers.Count; ++k)
                        {
                            //if loop name is found in the current layers
                            if (loop.LayoutProps.Layers[k].Name.Equals(current.Name, StringComparison.OrdinalIgnoreCase))
                            {
                                ((CyDialogData)loop.LayoutProps.Materials[k].FillStyle).CopyValuesFrom((CyDialogData)CurrentLayoutProperties.Materials[j].FillStyle);
                                // The image is redrawn after each match, so a type may be redrawn
                                // several times, while types with no match keep their image.
                                var image = dgvWallTypes.Rows[i].Cells[2] as DataGridViewImageCell;
                                if (image != null)
                                {
                                    image.Value = (Image)null;
                                    image.Value = CreatePreviewImage(loop.LayoutProps);
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion

        #region Generated code

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// errMain was created with this.components, so disposing the container disposes it too;
        /// base.Dispose runs either way.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
	    }

        /// <summary>
        /// Besides placing controls, this wires the grid events, including dgvWallTypes.RowEnter
        /// and CellMouseLeave to handlers named dgvLayout_. It gives each scope radio button a Name
        /// and resource key of the form opt..., not its field name.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WallEditLayoutWizardPage));
            this.grpActivation = new Infragistics.Win.Misc.UltraGroupBox();
            this.groupGridWallTypes = new System.Windows.Forms.GroupBox();
            this.dgvWallTypes = new System.Windows.Forms.DataGridView();
            this.clmWallType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmWallThickness = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmLayerImage = new System.Windows.Forms.DataGridViewImageColumn();
            this.grpLayer = new System.Windows.Forms.GroupBox();
            this.pbLayerPreview = new System.Windows.Forms.PictureBox();
            this.btnCopyToNearEqualLayers = new System.Windows.Forms.Button();
            this.dgvLayout = new System.Windows.Forms.DataGridView();
            this.clmLayerName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmWidth = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmChangeRep = new System.Windows.Forms.DataGridViewButtonColumn();
            this.errMain = new System.Windows.Forms.ErrorProvider(this.components);
            this.groupingWorker = new System.ComponentModel.BackgroundWorker();
            this.grpChooseScope = new System.Windows.Forms.GroupBox();
            this.rboCurrentStory = new System.Windows.Forms.RadioButton();
            this.rboCurrentFoil = new System.Windows.Forms.RadioButton();
            this.rboSelectedWalls = new System.Windows.Forms.RadioButton();
            this.rboCurrentBuilding = new System.Windows.Forms.RadioButton();
            this.rboBuildings = new System.Windows.Forms.RadioButton();
            ((System.ComponentModel.ISupportInitialize)(this.grpActivation)).BeginInit();
            this.grpActivation.SuspendLayout();
            this.groupGridWallTypes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvWallTypes)).BeginInit();
            this.grpLayer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbLayerPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.errMain)).BeginInit();
            this.grpChooseScope.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpActivation
            // 
            this.grpActivation.Controls.Add(this.groupGridWallTypes);
            this.grpActivation.Controls.Add(this.grpLayer);
            resources.ApplyResources(this.grpActivation, "grpActivation");
            this.grpActivation.Name = "grpActivation";
            // 
            // groupGridWallTypes
            // 
            resources.ApplyResources(this.groupGridWallTypes, "groupGridWallTypes");
            this.groupGridWallTypes.Controls.Add(this.dgvWallTypes);
            this.groupGridWallTypes.Name = "groupGridWallTypes";
            this.groupGridWallTypes.TabStop = false;
            // 
            // dgvWallTypes
            // 
            this.dgvWallTypes.AllowUserToAddRows = false;
            this.dgvWallTypes.AllowUserToDeleteRows = false;
            this.dgvWallTypes.AllowUserToResizeColumns = false;
            this.dgvWallTypes.AllowUserToResizeRows = false;
            resources.ApplyResources(this.dgvWallTypes, "dgvWallTypes");
            this.dgvWallTypes.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.dgvWallTypes.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            this.dgvWallTypes.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgvWallTypes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvWallTypes.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmWallType,
            this.clmWallThickness,
            this.clmLayerImage});
            this.dgvWallTypes.MultiSelect = false;
            this.dgvWallTypes.Name = "dgvWallTypes";
            this.dgvWallTypes.ReadOnly = true;
            this.dgvWallTypes.RowHeadersVisible = false;
            this.dgvWallTypes.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvWallTypes_CellClick);
            this.dgvWallTypes.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLayout_CellMouseLeave);
            this.dgvWallTypes.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvWallTypes_DataError);
            this.dgvWallTypes.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvWallTypes_EditingControlShowing);
            this.dgvWallTypes.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLayout_RowEnter);
            // 
            // clmWallType
            // 
            resources.ApplyResources(this.clmWallType, "clmWallType");
            this.clmWallType.Name = "clmWallType";
            this.clmWallType.ReadOnly = true;
            // 
            // clmWallThickness
            // 
            resources.ApplyResources(this.clmWallThickness, "clmWallThickness");
            this.clmWallThickness.Name = "clmWallThickness";
            this.clmWallThickness.ReadOnly = true;
            // 
            // clmLayerImage
            // 
            resources.ApplyResources(this.clmLayerImage, "clmLayerImage");
            this.clmLayerImage.Name = "clmLayerImage";
            this.clmLayerImage.ReadOnly = true;
            this.clmLayerImage.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.clmLayerImage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // grpLayer
            // 
            resources.ApplyResources(this.grpLayer, "grpLayer");
            this.grpLayer.Controls.Add(this.pbLayerPreview);
            this.grpLayer.Controls.Add(this.btnCopyToNearEqualLayers);
            this.grpLayer.Controls.Add(this.dgvLayout);
            this.grpLayer.Name = "grpLayer";
            this.grpLayer.TabStop = false;
            // 
            // pbLayerPreview
            // 
            resources.ApplyResources(this.pbLayerPreview, "pbLayerPreview");
            this.pbLayerPreview.Name = "pbLayerPreview";
            this.pbLayerPreview.TabStop = false;
            // 
            // btnCopyToNearEqualLayers
            // 
            resources.ApplyResources(this.btnCopyToNearEqualLayers, "btnCopyToNearEqualLayers");
            this.btnCopyToNearEqualLayers.Name = "btnCopyToNearEqualLayers";
            this.btnCopyToNearEqualLayers.UseVisualStyleBackColor = true;
            this.btnCopyToNearEqualLayers.Click += new System.EventHandler(this.btnCopyToNearEqualLayers_Click);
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
            this.clmChangeRep});
            resources.ApplyResources(this.dgvLayout, "dgvLayout");
            this.dgvLayout.MultiSelect = false;
            this.dgvLayout.Name = "dgvLayout";
            this.dgvLayout.ReadOnly = true;
            this.dgvLayout.RowHeadersVisible = false;
            this.dgvLayout.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLayout_CellClick);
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
            // clmChangeRep
            // 
            resources.ApplyResources(this.clmChangeRep, "clmChangeRep");
            this.clmChangeRep.Name = "clmChangeRep";
            this.clmChangeRep.ReadOnly = true;
            this.clmChangeRep.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.clmChangeRep.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // errMain
            // 
            this.errMain.ContainerControl = this;
            // 
            // grpChooseScope
            // 
            this.grpChooseScope.Controls.Add(this.rboCurrentStory);
            this.grpChooseScope.Controls.Add(this.rboCurrentFoil);
            this.grpChooseScope.Controls.Add(this.rboSelectedWalls);
            this.grpChooseScope.Controls.Add(this.rboCurrentBuilding);
            this.grpChooseScope.Controls.Add(this.rboBuildings);
            resources.ApplyResources(this.grpChooseScope, "grpChooseScope");
            this.grpChooseScope.Name = "grpChooseScope";
            this.grpChooseScope.TabStop = false;
            // 
            // rboCurrentStory
            // 
            resources.ApplyResources(this.rboCurrentStory, "optCurrentStory");
            this.rboCurrentStory.Name = "optCurrentStory";
            this.rboCurrentStory.TabStop = true;
            this.rboCurrentStory.UseVisualStyleBackColor = true;
            // 
            // rboCurrentFoil
            // 
            resources.ApplyResources(this.rboCurrentFoil, "optCurrentFoil");
            this.rboCurrentFoil.Name = "optCurrentFoil";
            this.rboCurrentFoil.TabStop = true;
            this.rboCurrentFoil.UseVisualStyleBackColor = true;
            // 
            // rboSelectedWalls
            // 
            resources.ApplyResources(this.rboSelectedWalls, "optSelectedWalls");
            this.rboSelectedWalls.Name = "optSelectedWalls";
            this.rboSelectedWalls.TabStop = true;
            this.rboSelectedWalls.UseVisualStyleBackColor = true;
            // 
            // rboCurrentBuilding
            // 
            resources.ApplyResources(this.rboCurrentBuilding, "optCurrentBuilding");
            this.rboCurrentBuilding.Name = "optCurrentBuilding";
            this.rboCurrentBuilding.TabStop = true;
            this.rboCurrentBuilding.UseVisualStyleBackColor = true;
            // 
            // rboBuildings
            // 
            resources.ApplyResources(this.rboBuildings, "optBuildings");
            this.rboBuildings.Name = "optBuildings";
            this.rboBuildings.TabStop = true;
            this.rboBuildings.UseVisualStyleBackColor = true;
            // 
            // WallEditLayoutWizardPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpChooseScope);
            this.Controls.Add(this.grpActivation);
            this.Name = "WallEditLayoutWizardPage";
            ((System.ComponentModel.ISupportInitialize)(this.grpActivation)).EndInit();
            this.grpActivation.ResumeLayout(false);
            this.groupGridWallTypes.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvWallTypes)).EndInit();
            this.grpLayer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbLayerPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.errMain)).EndInit();
            this.grpChooseScope.ResumeLayout(false);
            this.grpChooseScope.PerformLayout();
            this.ResumeLayout(false);

	    }

        private Infragistics.Win.Misc.UltraGroupBox grpActivation;
        private System.Windows.Forms.DataGridView dgvWallTypes;
        private System.Windows.Forms.DataGridView dgvLayout;
        private System.Windows.Forms.GroupBox grpLayer;
        private System.Windows.Forms.Button btnCopyToNearEqualLayers;
        private System.Windows.Forms.ErrorProvider errMain;
        private System.Windows.Forms.GroupBox groupGridWallTypes;
        private System.ComponentModel.BackgroundWorker groupingWorker;
        private System.Windows.Forms.PictureBox pbLayerPreview;
        private DataGridViewTextBoxColumn clmLayerName;
        private DataGridViewTextBoxColumn clmWidth;
        private DataGridViewButtonColumn clmChangeRep;
        private GroupBox grpChooseScope;
        private RadioButton rboCurrentStory;
        private RadioButton rboCurrentFoil;
        private RadioButton rboSelectedWalls;

        #endregion
        private RadioButton rboCurrentBuilding;
        private RadioButton rboBuildings;
        private DataGridViewTextBoxColumn clmWallType;
        private DataGridViewTextBoxColumn clmWallThickness;
        private DataGridViewImageColumn clmLayerImage;
    }
}
