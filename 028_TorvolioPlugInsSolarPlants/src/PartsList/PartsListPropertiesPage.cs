/*
 * Shows a solar plant's parts list read-only inside a dialog page. When the page is initialised
 * with SolarPlantPartsListProperties data, it builds grid columns from the column list in
 * PlantPartsListItem, binds the grid to the item list and formats the two price columns as
 * currency. Columns are addressed by position, so their order must match that list.
 */
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    public sealed class PartsListPropertiesPage : CyUserDialogPage
    {

        #region FIELDS and ENUMS
        private System.ComponentModel.IContainer components;
        private DataGridView dgvPartsList;
        #endregion // FIELDS and ENUMS

        #region CONSTRUCTORS


        /// <summary>
        /// Creates a new instance of the <see cref="PartsListPropertiesPage"/> type.
        /// </summary>
        public PartsListPropertiesPage()
        {
            InitializeComponent();
        }
        #endregion // CONSTRUCTORS

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {

            SolarPlantPartsListProperties data = Data as SolarPlantPartsListProperties;
            // Any other data type leaves the page without columns or rows, and the base
            // initialisation is skipped as well.
            if (data == null)
                return;


            // The columns are created before the grid is bound, so the item list fills these
            // predefined columns; the indexes used below match the positions in
            // PrepareDataGridViewCoumm, where 2 and 3 are the price entries and 4 is the plant
            // guid.
            CyCore.Export.ColumnInfo.InitDataGrid(PlantPartsListItem.PrepareDataGridViewCoumm(), this.dgvPartsList);
            base.OnInitDialogPage(sender, e);

            dgvPartsList.DataSource = data.PartsList.ItemList;

            dgvPartsList.ReadOnly = true;
            this.Dock = DockStyle.Fill;
            // "C" uses the current culture's currency symbol and decimal places, and prices are
            // right-aligned so the decimals line up.
            dgvPartsList.Columns[3].DefaultCellStyle.Format = "C";
            dgvPartsList.Columns[3].DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopRight;
            dgvPartsList.Columns[1].Width = 85;
            dgvPartsList.Columns[2].DefaultCellStyle.Format = "C";
            dgvPartsList.Columns[2].DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopRight;
            dgvPartsList.Columns[1].ReadOnly = true;

            // The plant guid column stays bound but is hidden from the user.
            dgvPartsList.Columns[4].Visible = false;


        }

        #region DISPOSE

        /// <summary>
        /// Dispose method (see 'Dispose/Finalize Pattern' in MSDN documentation for further details).
        /// </summary>
        /// <param name="disposing">True to release both managed and unmanaged resources; 'false' to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion // DISPOSE
        [global::NineRays.Obfuscator.NotObfuscateAttribute()]
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(PartsListPropertiesPage));
            this.dgvPartsList = new System.Windows.Forms.DataGridView();
            ((System.ComponentModel.ISupportInitialize)(this.dgvPartsList)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // dgvPartsList
            // 
            this.dgvPartsList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvPartsList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
            this.dgvPartsList.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgvPartsList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            resources.ApplyResources(this.dgvPartsList, "dgvPartsList");
            this.dgvPartsList.Name = "dgvPartsList";
            this.dgvPartsList.RowHeadersVisible = false;
            // 
            // PartsListPropertiesPage
            // 
            this.Controls.Add(this.dgvPartsList);
            this.Name = "PartsListPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.dgvPartsList)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

    }
}
