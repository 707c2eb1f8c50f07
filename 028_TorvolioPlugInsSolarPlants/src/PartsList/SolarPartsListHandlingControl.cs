/*
 * Hosts the editable parts list for the active document: a combo box of plants taken from
 * PartsListHandler, a grid bound to the parts list built for the selected plant, and a label
 * showing the sum. Events from the handler (order changed, list rebuilt, selection changed) and
 * from the document manager drive the refreshes. UpdateGridPlants refills the combo, rebuilds the
 * list for the selected plant, binds it through SetDataSource and locks or restores column
 * editability. The m_formatColumns flag is shared by all handlers: while it is false, combo index
 * changes and cell edits are ignored, so updates the control makes itself don't set off rebuilds.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Export;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    public class SolarPartsListHandlingControl : UserControl
    {
        #region FIELDS

        /// <summary>
        /// Replaced on every SetDataSource call; CellValueChanged reads its list to find the item
        /// behind an edited row.
        /// </summary>
        BindingSource bindingSource;
        /// <summary>
        /// Each method that lowers this flag raises it again at its end or in a finally block.
        /// </summary>
        bool m_formatColumns;
        /// <summary>
        /// Holds the ReadOnly state of columns 1 and above, saved when combo entry 0 locks them; it
        /// is null when nothing is saved, and element 0 is never filled.
        /// </summary>
        private bool[] m_columnsReadOnly;
        private readonly PartsListHandler m_handler;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ImageList toolbarImageList;
        private System.Windows.Forms.TabControl tabProduct;
        private System.Windows.Forms.TabPage tabShoppingCard;
        private System.Windows.Forms.Panel pnlDataGrid;
        private System.Windows.Forms.DataGridView dataGridPartsList;
        private System.Windows.Forms.ComboBox cboPlantList;
        private System.Windows.Forms.Button btnStartReport;
        private System.Windows.Forms.Label lblHintDelete;
        private System.Windows.Forms.Label lblSumValue;
        private System.Windows.Forms.Label lblSum;
        #endregion // FIELDS
        /// <summary>
        /// Raised when the export of the parts list is requested
        /// </summary>
        internal event EventHandler PartsListExportClick;
        #region CONSTRUCTOR

        /// <summary>
        /// Builds the grid columns once, hooks four document manager events and subscribes to the
        /// handler; the flag stays false until the end of construction.
        /// </summary>
        internal SolarPartsListHandlingControl()
        {
            InitializeComponent();
            m_formatColumns = false;

            System.Collections.Generic.List<string> illustration = new System.Collections.Generic.List<string>();

            // The columns come only from InitDataGrid, so binding a list later doesn't add
            // generated columns beside them and the fixed indexes stay valid.
            dataGridPartsList.AutoGenerateColumns = false;
            string pathImages = System.IO.Path.Combine(Torvolio.PrilaZo.GlobalConfig.AppPlugInPath, "SelteNor\\Images");
            if (System.IO.Directory.Exists(pathImages))
            {
                foreach (string path in System.IO.Directory.GetFiles(pathImages, "*.png"))
                {
                    illustration.Add(path);
                }
            }
            CyCore.Export.ColumnInfo.InitDataGrid(PlantPartsListItem.PrepareDataGridViewCoumm(), dataGridPartsList);
            dataGridPartsList.Columns[3].DefaultCellStyle.Format = "C";
            dataGridPartsList.Columns[3].DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopRight;
            dataGridPartsList.Columns[2].DefaultCellStyle.Format = "C";
            dataGridPartsList.Columns[2].DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopRight;
            dataGridPartsList.Columns[4].Visible = false;

            // All four document events reset the view through OnActiveDocumentChange, and Dispose
            // removes exactly these four handlers.
            CyCore.Application.DocManager.ActiveDocumentChanged += this.OnActiveDocumentChange;
            CyCore.Application.DocManager.DocumentClosed += this.OnActiveDocumentChange;
            CyCore.Application.DocManager.DocumentCreated += this.OnActiveDocumentChange;
            CyCore.Application.DocManager.DocumentLoaded += this.OnActiveDocumentChange;


            Torvolio.PrilaZo.VersionResources.ReadOpen();
            Torvolio.PrilaZo.VersionResources.ReadValue("strRequestMailAddress", string.Empty);
            Torvolio.PrilaZo.VersionResources.ReadClose();


            m_handler = new PartsListHandler();
            m_handler.OrderChanged += this.OnOrderChanged;
            m_handler.PartsListRebuilded += this.OnPartsListRebuilded;
            m_handler.SelectionChanged += this.OnSelectionChanged;
            m_formatColumns = true;
        }
        #endregion // CONSTRUCTOR

        private void OnRebuild()
        {
            UpdateGridPlants();
        }

        /// <summary>
        /// Rebinds the plant combo to the handler's PlantList and tries to keep the previous
        /// selection index.
        /// </summary>
        private void UpdatePlants()
        {
            m_formatColumns = false;
            try
            {
                // The old count and index are read before the reset, because clearing the
                // DataSource discards both.
                int count = cboPlantList.Items.Count;
                int selectedIndex = cboPlantList.SelectedIndex;
                // The selection and binding are cleared before rebinding; the flag is down, so the
                // index changes this causes don't rebuild the grid.
                cboPlantList.SelectedIndex = -1;
                cboPlantList.DataSource = null;
                cboPlantList.FormattingEnabled = false;
                cboPlantList.DataSource = m_handler.PlantList;
                cboPlantList.DisplayMember = "Name";
                cboPlantList.ResetBindings();
                if (cboPlantList.Items.Count > 0)
                {
                    //Einträge aus der Combobox entfernt, SelectedIndex = -1
                    if (m_handler.PlantList.Count == 2)
                    {
                        // With exactly two entries the second one is chosen; Enabled evaluates to
                        // true here because the count is above one.
                        cboPlantList.SelectedIndex = 1;
                        cboPlantList.Enabled = m_handler.PlantList.Count > 1;
                    }
                    else
                    {
                        // The old index is kept only if the list didn't shrink. For example, old
                        // count 3 and index 2 with a new count of 4 gives index 2, while old count
                        // 5 with a new count of 3 falls back to 0. An old index of -1 stays -1,
                        // which leaves nothing selected.
                        cboPlantList.SelectedIndex = count <= cboPlantList.Items.Count ? selectedIndex : 0;

                        // When the control sits in a dock window, the pane is shown for more than
                        // one plant entry and closed otherwise.
                        Infragistics.Win.UltraWinDock.DockableWindow dockableWindow = Parent as Infragistics.Win.UltraWinDock.DockableWindow;
                        if (dockableWindow != null)
                        {
                            if (m_handler.PlantList.Count > 1)
                            {
                                dockableWindow.Pane.Show();
                            }
                            else
                            {
                                dockableWindow.Pane.Close();
                            }
                        }
                    }
                }
            }
            finally
            {
                // Raising the flag in finally keeps the other handlers working even if the
                // rebinding throws.
                m_formatColumns = true;
            }
        }
        /// <summary>
        /// Performs a full refresh in a fixed order: the combo first, so that SelectedIndex already
        /// reflects the new plant list before the grid is built from it.
        /// </summary>
        private void UpdateGridPlants()
        {
            UpdatePlants();

            m_formatColumns = false;

            if (cboPlantList.SelectedIndex > -1)
            {
                PlantListItem plantListItem = cboPlantList.SelectedItem as PlantListItem;
                if (plantListItem != null)
                {
                    // The parts list is built afresh from the selected plant's guid, and its Sum
                    // feeds the label in currency format.
                    PlantPartsList plantPartsList = m_handler.BuildPartsList(plantListItem.Guid);
                    lblSumValue.Text = plantPartsList.Sum.ToString("C");
                    SetDataSource(plantPartsList);
                }
            }


            // Shows the tab again if OnActiveDocumentChange hid it.
            if (!this.tabShoppingCard.Visible)
            {
                this.tabShoppingCard.Visible = true;
            }

            // Clears the current cell so that no old cell position carries over into the rebound
            // rows.
            this.dataGridPartsList.CurrentCell = null;

            // Selecting combo entry 0 makes every column except column 0 read-only. For example,
            // with 5 columns, columns 1 to 4 are saved and locked. Any other entry restores the
            // saved states.
            if (this.dataGridPartsList.Columns.Count > 0 && cboPlantList.SelectedIndex == 0)
            {
                // States are saved only when nothing is saved yet, so repeated refreshes on entry
                // 0 don't overwrite the original states with the locked ones.
                bool store = m_columnsReadOnly == null;
                if (store)
                {
                    m_columnsReadOnly = new bool[this.dataGridPartsList.Columns.Count];
                }
                for (int i = 1; i < this.dataGridPartsList.Columns.Count; i++)
                {
                    if (store)
                    {
                        m_columnsReadOnly[i] = this.dataGridPartsList.Columns[i].ReadOnly;
                    }
                    this.dataGridPartsList.Columns[i].ReadOnly = true;
                }
            }
            else if (m_columnsReadOnly != null)
            {
                // The loop is bounded by both lengths, in case the column count changed since the
                // states were saved.
                for (int i = 1; i < m_columnsReadOnly.Length && i < this.dataGridPartsList.Columns.Count; i++)
                {
                    this.dataGridPartsList.Columns[i].ReadOnly = m_columnsReadOnly[i];
                }
                // Set to null so that the next lock saves fresh states.
                m_columnsReadOnly = null;
            }

            m_formatColumns = true;
        }

        /// <summary>
        /// Detaches the grid before attaching a new BindingSource, so the old list is not shown
        /// while the new one is bound.
        /// </summary>
        internal void SetDataSource(PlantPartsList plantPartsList)
        {
            bindingSource = new BindingSource();
            this.dataGridPartsList.DataSource = null;

            if (m_handler == null)
            {
                return;
            }

            // Binding through the BindingSource lets CellValueChanged later remove items and reset
            // the bindings.
            bindingSource.DataSource = plantPartsList.ItemList;
            this.dataGridPartsList.DataSource = this.bindingSource;

            //Farbe der Positionstexte ändern
            for (int i = 0; i < this.dataGridPartsList.Rows.Count; i++)
            {
                // Stops when the grid holds more rows than the item list, so the list index never
                // runs past its end.
                if (i > plantPartsList.ItemList.Count - 1)
                {
                    break;
                }
                foreach (DataGridViewCell cell in this.dataGridPartsList.Rows[i].Cells)
                {
                    PlantPartsListItem item = plantPartsList.ItemList[i] as PlantPartsListItem;

                    // Only items whose colour is not black and whose Amount is exactly 1.0 colour
                    // every cell of their row; all other rows keep the default style.
                    if (item != null && (item.ForeColor != System.Drawing.Color.Black && item.Amount==1.0))
                    {
                        cell.Style.ForeColor = item.ForeColor;
                    }
                }
            }

        }
        internal PartsListHandler PartsListHandler
        {
            get
            {
                return m_handler;
            }
        }

        /// <summary>
        /// Hides the tab when no document is active and unbinds the grid and the combo. The flag is
        /// lowered around clearing the combo so its index change doesn't rebuild. The content comes
        /// back only through UpdateGridPlants.
        /// </summary>
        private void OnActiveDocumentChange(DocumentEventArgs e)
        {
            this.tabShoppingCard.Visible = CyCore.Application.ActiveDocument != null;
            this.dataGridPartsList.DataSource = null;
            m_formatColumns = false;
            cboPlantList.DataSource = null;
            m_formatColumns = true;
        }

        private void OnOrderChanged(object sender, EventArgs e)
        {
            UpdateGridPlants();
        }

        private void OnPartsListRebuilded(object sender, EventArgs e)
        {
            OnRebuild();
        }

        /// <summary>
        /// Raised only while a document is active, with the handler as sender and no event args, so
        /// subscribers reach the data through the sender.
        /// </summary>
        private void PartsListPageControl_ExportClick(object sender, EventArgs e)
        {
            if (CyCore.Application.ActiveDocument == null)
            {
                return;
            }
            if (PartsListExportClick != null)
            {
                PartsListExportClick(m_handler, null); 
            }
        }

        /// <summary>
        /// Überprüft die geänderten Zellen
        /// </summary>
        private void dataGridPartsList_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {

            // Edits written by the control itself are ignored while the flag is down.
            if (m_formatColumns == false) return;

            //prüfe auf veränderte Column "Gesamtpreis"
            System.Collections.Generic.List<PartsListItem> dataSource = this.bindingSource.DataSource as System.Collections.Generic.List<PartsListItem>;

            // If the bound list is not a List<PartsListItem>, or is empty, the method stops here
            // and the sum is not updated.
            if (dataSource == null || dataSource.Count == 0) return;

            // The row index is used directly as the list index, which assumes the grid shows the
            // list unsorted and in full.
            PartsListItem plantPartsListItem = dataSource[e.RowIndex];
            // A net amount below 1 removes the item; ResetBindings(false) tells the grid that the
            // list contents changed but not its structure.
            if (plantPartsListItem.AmountNet < 1.0)
            {
                dataSource.Remove(plantPartsListItem);
                bindingSource.ResetBindings(false);
            }
            else
            {
                PlantPartsListItem plantPartsList = plantPartsListItem as PlantPartsListItem;

                switch (e.ColumnIndex)
                {
                    case 0:
                        // The amount is the net amount rounded up to whole units: AmountNet 7 with
                        // UnitAmount 3 gives 7 / 3 ≈ 2.33, which rounds up to Amount 3.
                        plantPartsList.Amount = Math.Ceiling(plantPartsList.AmountNet / plantPartsList.UnitAmount);
                        // Editing the amount of a red row turns the item black and gives its cells
                        // the default colour.
                        if (plantPartsList.ForeColor == System.Drawing.Color.Red)
                        {
                            plantPartsList.ForeColor = System.Drawing.Color.Black;
                            foreach (DataGridViewCell dc in dataGridPartsList.Rows[e.RowIndex].Cells)
                            {
                                dc.Style.ForeColor = System.Windows.Forms.Control.DefaultForeColor;
                            }
                        }
                        break;
                    // After an edit in the price column, the discount is reset to 0 and written
                    // into column 2. The flag is down so this write doesn't re-enter the handler,
                    // and "#.##" turns a zero into an empty string.
                    case 3:
                        if (dataSource.Count > 0)
                        {
                            // This acts on the item of the edited row.
                            plantPartsList = (PlantPartsListItem) dataSource[e.RowIndex];
                            if (plantPartsList.Amount == 0)
                            {
                                dataSource.Remove(plantPartsList);
                            }
                            m_formatColumns = false;
                            plantPartsList.Discount = 0;
                            dataGridPartsList.Rows[e.RowIndex].Cells[2].Value = (plantPartsList.Discount*100).ToString("#.##");
                            m_formatColumns = true;
                        }
                        break;
                    case 2:
                        m_formatColumns = true;
                        break;

                    default:
                        break;
                }
                // Refreshes column 3 of the edited row from its bound value, so the changes above
                // show up.
                this.dataGridPartsList.UpdateCellValue(3, e.RowIndex);
            }
            m_formatColumns = true;

            PlantListItem plItem = cboPlantList.SelectedItem as PlantListItem;

            //Nettosumme der Position ändern
            if (plItem != null)
            {
                // The sum comes from a freshly built list for the selected plant and is shown with
                // two currency decimals.
                PlantPartsList plantPartsList = m_handler.BuildPartsList(plItem.Guid);
                lblSumValue.Text = plantPartsList.Sum.ToString("C2");
            }
        }

        /// <summary>
        /// Only index changes made while the flag is up trigger a rebuild; changes the control
        /// makes itself run with the flag down.
        /// </summary>
        private void cboPlantList_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (m_formatColumns)
            {
                UpdateGridPlants();
            }
        }

        /// <summary>
        /// When the sender is a solar plant, selects the combo entry with the same guid, and that
        /// change rebuilds the grid through cboPlantList_SelectedIndexChanged. If no entry matches,
        /// the selection stays as it was.
        /// </summary>
        private void OnSelectionChanged(object sender, EventArgs e)
        {

            Torvolio.CaltaRa.Elements.BaseSolarPlant plant = sender as Torvolio.CaltaRa.Elements.BaseSolarPlant;
            if (plant != null)
            {
                foreach (object obj in cboPlantList.Items)
                {
                    PlantListItem item = obj as PlantListItem;
                    if (item != null)
                    {
                        if (item.Guid == plant.ObjectGuid)
                        {
                            cboPlantList.SelectedItem = item;
                            return;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Unhooks the four document manager events so the shared manager stops calling into this
        /// disposed control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                CyCore.Application.DocManager.ActiveDocumentChanged -= this.OnActiveDocumentChange;
                CyCore.Application.DocManager.DocumentClosed -= this.OnActiveDocumentChange;
                CyCore.Application.DocManager.DocumentCreated -= this.OnActiveDocumentChange;
                CyCore.Application.DocManager.DocumentLoaded -= this.OnActiveDocumentChange;
            }
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// Designer layout; it also wires CellValueChanged, the combo's SelectedIndexChanged and
        /// the report button's Click to the handlers above.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarPartsListHandlingControl));
            this.tabProduct = new System.Windows.Forms.TabControl();
            this.tabShoppingCard = new System.Windows.Forms.TabPage();
            this.pnlDataGrid = new System.Windows.Forms.Panel();
            this.dataGridPartsList = new System.Windows.Forms.DataGridView();
            this.cboPlantList = new System.Windows.Forms.ComboBox();
            this.lblSumValue = new System.Windows.Forms.Label();
            this.lblSum = new System.Windows.Forms.Label();
            this.btnStartReport = new System.Windows.Forms.Button();
            this.lblHintDelete = new System.Windows.Forms.Label();
            this.toolbarImageList = new System.Windows.Forms.ImageList(this.components);
            this.tabProduct.SuspendLayout();
            this.tabShoppingCard.SuspendLayout();
            this.pnlDataGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridPartsList)).BeginInit();
            this.SuspendLayout();
            // 
            // tabProduct
            // 
            this.tabProduct.Controls.Add(this.tabShoppingCard);
            resources.ApplyResources(this.tabProduct, "tabProduct");
            this.tabProduct.Name = "tabProduct";
            this.tabProduct.SelectedIndex = 0;
            // 
            // tabShoppingCard
            // 
            this.tabShoppingCard.AllowDrop = true;
            resources.ApplyResources(this.tabShoppingCard, "tabShoppingCard");
            this.tabShoppingCard.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(204)))), ((int)(((byte)(220)))), ((int)(((byte)(240)))));
            this.tabShoppingCard.Controls.Add(this.pnlDataGrid);
            this.tabShoppingCard.Controls.Add(this.cboPlantList);
            this.tabShoppingCard.Controls.Add(this.lblSumValue);
            this.tabShoppingCard.Controls.Add(this.lblSum);
            this.tabShoppingCard.Controls.Add(this.btnStartReport);
            this.tabShoppingCard.Controls.Add(this.lblHintDelete);
            this.tabShoppingCard.Name = "tabShoppingCard";
            // 
            // pnlDataGrid
            // 
            resources.ApplyResources(this.pnlDataGrid, "pnlDataGrid");
            this.pnlDataGrid.Controls.Add(this.dataGridPartsList);
            this.pnlDataGrid.Name = "pnlDataGrid";

            // 
            // dataGridPartsList
            // 
            this.dataGridPartsList.AllowDrop = true;
            this.dataGridPartsList.AllowUserToAddRows = false;
            this.dataGridPartsList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridPartsList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
            this.dataGridPartsList.BackgroundColor = System.Drawing.Color.White;
            this.dataGridPartsList.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dataGridPartsList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            resources.ApplyResources(this.dataGridPartsList, "dataGridPartsList");
            this.dataGridPartsList.GridColor = System.Drawing.Color.FromArgb(((int)(((byte)(241)))), ((int)(((byte)(247)))), ((int)(((byte)(254)))));
            this.dataGridPartsList.Name = "dataGridPartsList";
            this.dataGridPartsList.RowHeadersVisible = false;
            this.dataGridPartsList.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridPartsList_CellValueChanged);
            // 
            // cboPlantList
            // 
            resources.ApplyResources(this.cboPlantList, "cboPlantList");
            this.cboPlantList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboPlantList.FormattingEnabled = true;
            this.cboPlantList.Name = "cboPlantList";

            this.cboPlantList.SelectedIndexChanged += new System.EventHandler(this.cboPlantList_SelectedIndexChanged);
            // 
            // lblSumValue
            // 
            resources.ApplyResources(this.lblSumValue, "lblSumValue");
            this.lblSumValue.Name = "lblSumValue";
            // 
            // lblSum
            // 
            resources.ApplyResources(this.lblSum, "lblSum");
            this.lblSum.Name = "lblSum";
            // 
            // btnStartReport
            // 
            resources.ApplyResources(this.btnStartReport, "btnStartReport");
            this.btnStartReport.Name = "btnStartReport";
            this.btnStartReport.UseVisualStyleBackColor = true;
            this.btnStartReport.Click += new System.EventHandler(this.PartsListPageControl_ExportClick);
            // 
            // lblHintDelete
            // 
            resources.ApplyResources(this.lblHintDelete, "lblHintDelete");
            this.lblHintDelete.ForeColor = System.Drawing.Color.Green;
            this.lblHintDelete.Name = "lblHintDelete";
            // 
            // toolbarImageList
            // 
            this.toolbarImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("toolbarImageList.ImageStream")));
            this.toolbarImageList.TransparentColor = System.Drawing.Color.Transparent;
            this.toolbarImageList.Images.SetKeyName(0, "Shopping24.png");
            this.toolbarImageList.Images.SetKeyName(1, "Montage.png");
            this.toolbarImageList.Images.SetKeyName(2, "module.png");
            this.toolbarImageList.Images.SetKeyName(3, "Wechselrichter.png");
            // 
            // SolarPartsListHandlingControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(204)))), ((int)(((byte)(220)))), ((int)(((byte)(240)))));
            this.Controls.Add(this.tabProduct);
            this.Name = "PartsListHandlingControl";
            this.tabProduct.ResumeLayout(false);
            this.tabShoppingCard.ResumeLayout(false);
            this.tabShoppingCard.PerformLayout();
            this.pnlDataGrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridPartsList)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
