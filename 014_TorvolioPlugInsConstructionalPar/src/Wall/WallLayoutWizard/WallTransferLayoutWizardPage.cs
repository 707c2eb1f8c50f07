/*
 * Lets the user pick a wall search scope, lists the resulting layout types and shows the layers of
 * the chosen type, whose fill styles can then be copied to other types. UpdateDialogData maps the
 * radio buttons to and from SearchOptions and calls fillDgv, which recomputes the layout types and
 * adds one row per type in list order, so grid row i shows WallLayoutTypes[i]. Entering a row
 * refills the layer grid, redraws the preview, stores the row index in SourceIndex and makes that
 * type's layout the copy source in layoutProps. The copy handlers push fill styles from
 * layoutProps onto types whose layers match by name, and by width where required, and then redraw
 * their preview cells.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.ConstructionalParts.Resources;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    /// <summary>
    /// Wizard page used to edit the transferred Layout
    /// </summary>
	public partial class WallTransferLayoutWizardPage : CyWizardPage
    {
        #region Variables

        ComboBox comboBox;

        /// <summary>
        /// Set from Data on init and on every UpdateDialogData; when Data is of another type it
        /// stays null, and fillDgv then leaves both grids empty.
        /// </summary>
        internal TransferWallLayoutData wallLayoutData;

        /// <summary>
        /// Row index that fillDgv passes to FillUpDgvLayout when refilling the layer grid.
        /// </summary>
        internal int CurrentRow;

        /// <summary>
        /// Column positions in dgvWallTypes, in the order the columns are added; CellClick compares
        /// ColumnIndex against Image.
        /// </summary>
        private enum WallTypeIndex
        {
            WallType = 0,
            Thickness = 1,
            Image = 2
        }
        /// <summary>
        /// Source layout for the copy handlers: fillDgv sets it to the first type and RowEnter to
        /// the entered row's type; it is null until one of them has run with at least one type.
        /// </summary>
        private BaseLayoutProperties layoutProps = null;
        int oldFocusCheck = 0;

	    #endregion

        public WallTransferLayoutWizardPage()
		{
            InitializeComponent();
            //Events
            optBuildings.CheckedChanged += OnWizardPageChanged;
            optCurrentBuilding.CheckedChanged += OnWizardPageChanged;
            optCurrentFoil.CheckedChanged += OnWizardPageChanged;
            optCurrentStory.CheckedChanged += OnWizardPageChanged;
            // The layer grid only displays data; disabling it and painting its cells in the
            // background colour makes that visible.
            dgvLayout.Enabled = false;
            dgvLayout.DefaultCellStyle.BackColor = SystemColors.ControlLight;
        }

        

        /// <summary>
        /// Computes the layout types up front, then enables the selected-walls scope only if the
        /// document has a selected wall other than the first type's owner.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            wallLayoutData = Data as TransferWallLayoutData;

            // With Data of another type the page returns before the base initialisation runs.
            if (wallLayoutData == null)
            {
                return;
            }
            
            wallLayoutData.ComputeWalls();

            //Disable Selected Walls button if there is nothing to select.
            if (wallLayoutData.WallLayoutTypes.Count > 0)
            {
                // The first type's layout parent is taken as the wall being edited; if it is not a
                // BaseWall, the selected-walls option keeps its current state.
                BaseWall owner = wallLayoutData.WallLayoutTypes[0].LayoutProps.Parent as BaseWall;

                if (owner != null)
                {
                    optSelectedWalls.Enabled = false;
                    foreach (IBaseObject selObj in owner.Document.SelectedObjects)
                    {
                        // Strip foundations and bearers are excluded here; for example, a
                        // selection holding only the owner and a bearer keeps the option disabled.
                        if ((selObj is BaseWall) && !(selObj is BaseStripFoundation) && !(selObj is BaseBearer) && selObj != owner)
                        {
                            optSelectedWalls.Enabled = true;
                            break;

                        }
                    }
                }
            }
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// A true flag reads the radio buttons into SearchOptions and a false flag writes
        /// SearchOptions back into them; both directions then rebuild the grids.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Guards against re-entry while this update runs, for example through the
            // CheckedChanged events raised when the radio buttons are set below; nested calls
            // report Success and do nothing.
            if (updatingDialogData)
                return UpdateDialogDataResult.Success;

            wallLayoutData = Data as TransferWallLayoutData;

            if (wallLayoutData == null)
                return UpdateDialogDataResult.Failed;

            updatingDialogData = true;
            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                // Buttons are tested in this order and SelectedElements is the fallback, so with
                // no button checked the scope becomes SelectedElements.
                wallLayoutData.SearchOptions = optBuildings.Checked ? ItemListSearchOptions.Buildings :
                        optCurrentBuilding.Checked ? ItemListSearchOptions.CurrentBuilding :
                        optCurrentStory.Checked ? ItemListSearchOptions.CurrentStory :
                        optCurrentFoil.Checked ? ItemListSearchOptions.CurrentFoil :
                        ItemListSearchOptions.SelectedElements;
                fillDgv();
                result = UpdateDialogDataResult.TransferredDataFromControls;
            }
            else
            {
                // Each button gets its own comparison, so exactly one ends up checked when
                // SearchOptions holds one of these five values.
                optBuildings.Checked = wallLayoutData.SearchOptions == ItemListSearchOptions.Buildings;
                optCurrentBuilding.Checked = wallLayoutData.SearchOptions == ItemListSearchOptions.CurrentBuilding;
                optCurrentStory.Checked = wallLayoutData.SearchOptions == ItemListSearchOptions.CurrentStory;
                optCurrentFoil.Checked = wallLayoutData.SearchOptions == ItemListSearchOptions.CurrentFoil;
                optSelectedWalls.Checked = wallLayoutData.SearchOptions == ItemListSearchOptions.SelectedElements;
                fillDgv();
                result = UpdateDialogDataResult.TransferredDataToControls;
            }
            updatingDialogData = false;
            return result;
        }

        #region Events

        /// <summary>
        /// Clears the wall-type grid and recomputes the layout types for the current scope, then
        /// adds one row per type holding its type description, its thickness and a 100 by 100
        /// preview.
        /// </summary>
        private void fillDgv()
        {
            dgvWallTypes.Rows.Clear();

            // A null wallLayoutData skips this call and the block below, because the lifted
            // comparison null > 0 is false.
            wallLayoutData?.ComputeWalls();

            //If there are no walls, skip this part
            if (wallLayoutData?.WallLayoutTypes.Count > 0)
            {
                foreach (WallLayoutType wlType in wallLayoutData.WallLayoutTypes)
                {
                    dgvWallTypes.Rows.Add(new object[]
                    {
                        BaseWallProperties.GetTypeDescription((int)wlType.WallType),
                        wlType.Thickness,
                        CreatePreviewImage(wlType.LayoutProps)
                    });
                }

                // The first type stays the copy source until a row is entered.
                if(dgvWallTypes.Rows.Count > 0)
                    layoutProps = wallLayoutData.WallLayoutTypes[0].LayoutProps;

                dgvWallTypes.Rows[0].Selected = true;
            }

            // Loads the layer grid for CurrentRow; when there are no wall-type rows this only
            // empties it.
            FillUpDgvLayout(CurrentRow);
        }

        /// <summary>
        /// Lists each layer of type i with its width converted to the default of the unit at
        /// GlobalConfig.Units[1] and rounded to that unit's decimal places; i must index
        /// WallLayoutTypes once the grid has rows.
        /// </summary>
        private void FillUpDgvLayout(int i)
        {
            dgvLayout.Rows.Clear();
            if (dgvWallTypes.Rows.Count < 1)
                return;
            Unit unit = (Unit)(GlobalConfig.Units[1].Clone());
            foreach (BaseLayer layer in wallLayoutData.WallLayoutTypes[i].LayoutProps.Layers)
            {
                dgvLayout.Rows.Add(new object[]
                {
                       layer.Name,
                       Util.Round(unit.GetDefaultValue(layer.Width), unit.DefaultDescription.DecimalPlaces),
                       false
                });
            }
        }

        /// <summary>
        /// Fixed 100 by 100 preview for the image column; the picture box preview uses the box's
        /// own size instead.
        /// </summary>
        public Image CreatePreviewImage(BaseLayoutProperties layout)
        {
            return layout.CreatePreviewImage(100, 100, true, 100, 100);
        }

        void dgvWalls_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            comboBox = e.Control as ComboBox;
        }

        void dgvWalls_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {

        }

        void dgvLayout_CellClicked(object sender, DataGridViewCellEventArgs e)
        {

        }

        /// <summary>
        /// Makes sure that a row in the layer grid that gets selected is immediately deselected
        /// </summary>
        void dgvLayout_CellStateChanged(object sender, DataGridViewCellStateChangedEventArgs e)
        {
            if (e.StateChanged == DataGridViewElementStates.Selected)
                dgvLayout.ClearSelection();
        }

        /// <summary>
        /// Raised when a wall-type row becomes current, and uses e.RowIndex directly as an index
        /// into WallLayoutTypes, relying on the row order fillDgv creates.
        /// </summary>
        void dgvWallTypes_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            Unit unit = (Unit)(GlobalConfig.Units[1].Clone());
            dgvLayout.Rows.Clear();
            foreach (BaseLayer layer in wallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps.Layers)
            {
                dgvLayout.Rows.Add(new object[]
                {
                        layer.Name,
                        Util.Round(unit.GetDefaultValue(layer.Width), unit.DefaultDescription.DecimalPlaces)
                });
                // These run inside the loop, so a type without layers leaves layoutProps and the
                // preview from the previous row.
                layoutProps = wallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps;
                oldFocusCheck = CurrentRow;
                pbLayerPreview.Image = layoutProps.CreatePreviewImage(pbLayerPreview.Width, pbLayerPreview.Height, true, pbLayerPreview.Width, pbLayerPreview.Height);
            }
            wallLayoutData.SourceIndex = e.RowIndex;
        }

        /// <summary>
        /// Allows to set an image or a color of a specific layer
        /// </summary>
        void dgvWallTypes_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Needs a current row in the layer grid and a real row; header clicks give a row index
            // of -1.
            if (wallLayoutData == null || dgvLayout.CurrentRow == null || e.RowIndex < 0)
                return;
            BaseLayoutProperties layoutProperities = wallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps;
            // Because of the && order, the fill-style dialog opens only for an image-column click
            // on a single-layer type, and the layout must then be AECProperties or the cast
            // throws; on OK the image cell is redrawn from the changed layout.
            if (e.ColumnIndex == (int)WallTypeIndex.Image && layoutProperities.Layers.Count == 1 && e.RowIndex > -1 &&
                ((AECProperties)(wallLayoutData.WallLayoutTypes[e.RowIndex].LayoutProps)).Materials[0].FillStyle.ShowDialog() == DialogResult.OK)
            {
                DataGridViewImageCell cell = dgvWallTypes.CurrentRow.Cells[2] as DataGridViewImageCell;
                if (cell != null)
                {
                    cell.Value = null;
                    cell.Value = CreatePreviewImage(layoutProperities);
                }
            }
        }

        /// <summary>
        /// Copies fill styles from layoutProps to each type whose layers have the same count and
        /// the same names in order, ignoring case; for example, source Brick, Insulation matches
        /// brick, insulation but not Insulation, Brick. Only materials present in both lists are
        /// copied, and every row's preview is redrawn whether it matched or not.
        /// </summary>
        private void optSet_CheckedChanged(object sender, EventArgs e)
        {
            //--- Copy to all wall types button ---
            for (int i = 0; i < wallLayoutData.WallLayoutTypes.Count; i++)
            {
                WallLayoutType wallLayout = wallLayoutData.WallLayoutTypes[i];

                if (wallLayout.LayoutProps.Layers.Count == layoutProps.Layers.Count)
                {
                    bool equal = true;
                    for (int j = 0; j < wallLayout.LayoutProps.Layers.Count; j++)
                    {
                        if (!wallLayout.LayoutProps.Layers[j].Name.Equals(layoutProps.Layers[j].Name, StringComparison.OrdinalIgnoreCase))
                        {
                            equal = false;
                            break;
                        }
                    }

                    if (equal)
                    {
                        for (int j = 0; j < wallLayout.LayoutProps.Materials.Count; j++)
                        {
                            if (layoutProps.Materials.Count > j)
                            {
                                wallLayout.LayoutProps.Materials[j].FillStyle.CopyValuesFrom(layoutProps.Materials[j].FillStyle);
                            }
                        }
                    }
                }


                // Cells[2] is the image column, WallTypeIndex.Image.
                DataGridViewImageCell cell = dgvWallTypes.Rows[i].Cells[2] as DataGridViewImageCell;
                if (cell != null)
                {
                    cell.Value = null;
                    cell.Value = CreatePreviewImage(wallLayout.LayoutProps);
                }
            }
        }

        /// <summary>
        /// Subscribing, even with an empty body, stops the grid from showing its default error
        /// dialog for data errors.
        /// </summary>
        void dgvWalls_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        /// <summary>
        /// Matches layers by name alone and at any position: each source layer's fill goes to every
        /// same-named layer of each type, the source layout included. If the source has two layers
        /// with one name, the fill of the later one wins. Materials are indexed by layer position,
        /// so each layout needs at least as many materials as layers.
        /// </summary>
        private void optSetMaterial_CheckedChanged(object sender, EventArgs e)
        {

            for (int i = 0; i < wallLayoutData.WallLayoutTypes.Count; i++)
            {
                WallLayoutType wallLayout = wallLayoutData.WallLayoutTypes[i];

                for (int j = 0; j < layoutProps.Layers.Count; j++)
                {
                    BaseLayer layer = layoutProps.Layers[j];
                    for (int k = 0; k < wallLayout.LayoutProps.Layers.Count; k++)
                    {
                        if (wallLayout.LayoutProps.Layers[k].Name.Equals(layer.Name, StringComparison.OrdinalIgnoreCase))
                        {
                            wallLayout.LayoutProps.Materials[k].FillStyle.CopyValuesFrom(layoutProps.Materials[j].FillStyle);

                            // A row's preview is redrawn once per matched layer, not once per
                            // type.
                            DataGridViewImageCell cell = dgvWallTypes.Rows[i].Cells[2] as DataGridViewImageCell;
                            if (cell != null)
                            {
                                cell.Value = null;
                                cell.Value = CreatePreviewImage(wallLayout.LayoutProps);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Handles the Click event of the optSet control. Copies material with the same layer name and width.
        /// </summary>
        private void optSetMaterialWidth_CheckedChanged(object sender, EventArgs e)
        {
            // Stricter than the name-only copy: the source layout itself is skipped by reference,
            // layer counts must agree, and each position must match on name (ignoring case) and on
            // width within 1e-05. For example, Brick 0.115 against brick 0.1150000001 copies, but
            // against Brick 0.175 it does not. Positions that fail are skipped one by one, so a
            // partly matching type receives only some fills.
            for (int i = 0; i < wallLayoutData.WallLayoutTypes.Count; i++)
            {
                WallLayoutType wallLayout = wallLayoutData.WallLayoutTypes[i];
                if (layoutProps != wallLayout.LayoutProps && wallLayout.LayoutProps.Layers.Count == layoutProps.Layers.Count)
                {

                    for (int j = 0; j < wallLayout.LayoutProps.Layers.Count; j++)
                    {
                        BaseLayer layer = wallLayout.LayoutProps.Layers[j];
                        if (layer.Name.Equals(layoutProps.Layers[j].Name, StringComparison.OrdinalIgnoreCase) && Math.Abs(layer.Width - layoutProps.Layers[j].Width) < 1e-05)
                        {
                            wallLayout.LayoutProps.Materials[j].FillStyle.CopyValuesFrom(layoutProps.Materials[j].FillStyle);
                        }
                    }
                }

                DataGridViewImageCell cell = dgvWallTypes.Rows[i].Cells[2] as DataGridViewImageCell;
                if (cell != null)
                {
                    cell.Value = null;
                    cell.Value = CreatePreviewImage(wallLayout.LayoutProps);
                }
            }
        }

        #endregion
    }
}
