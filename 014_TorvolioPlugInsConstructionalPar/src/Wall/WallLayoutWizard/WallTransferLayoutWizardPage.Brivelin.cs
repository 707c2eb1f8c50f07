/*
 * Builds the page's controls. A scope group holds five radio buttons. A layout group holds a
 * wall-type grid with type, thickness and preview-image columns, next to a layer group with a
 * preview picture and a grid of layer names and widths. Both grids are read-only and
 * single-select, and the user cannot add, delete or resize rows. Their events go to handlers in
 * the page's other part, and texts, sizes and positions come from the page's resources, applied
 * per control.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    partial class WallTransferLayoutWizardPage
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        System.ComponentModel.BackgroundWorker bgWorker1;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // The ErrorProvider was created into components, so this disposes it as well.
            if (disposing && (components != null))
            {
                components.Dispose();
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WallTransferLayoutWizardPage));
            this.bgWorker1 = new System.ComponentModel.BackgroundWorker();
            this.grpChooseScope = new System.Windows.Forms.GroupBox();
            this.optCurrentStory = new System.Windows.Forms.RadioButton();
            this.optCurrentFoil = new System.Windows.Forms.RadioButton();
            this.optSelectedWalls = new System.Windows.Forms.RadioButton();
            this.optCurrentBuilding = new System.Windows.Forms.RadioButton();
            this.optBuildings = new System.Windows.Forms.RadioButton();
            this.grpTransferredLayout = new Infragistics.Win.Misc.UltraGroupBox();
            this.groupGridWallTypes = new System.Windows.Forms.GroupBox();
            this.dgvWallTypes = new System.Windows.Forms.DataGridView();
            this.clmWallType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmWallThickness = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmLayerImage = new System.Windows.Forms.DataGridViewImageColumn();
            this.grpLayer = new System.Windows.Forms.GroupBox();
            this.pbLayerPreview = new System.Windows.Forms.PictureBox();
            this.dgvLayout = new System.Windows.Forms.DataGridView();
            this.clmLayerName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmWidth = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.grpChooseScope.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpTransferredLayout)).BeginInit();
            this.grpTransferredLayout.SuspendLayout();
            this.groupGridWallTypes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvWallTypes)).BeginInit();
            this.grpLayer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbLayerPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // grpChooseScope
            // 
            this.grpChooseScope.Controls.Add(this.optCurrentStory);
            this.grpChooseScope.Controls.Add(this.optCurrentFoil);
            this.grpChooseScope.Controls.Add(this.optSelectedWalls);
            this.grpChooseScope.Controls.Add(this.optCurrentBuilding);
            this.grpChooseScope.Controls.Add(this.optBuildings);
            this.grpChooseScope.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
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
            // 
            // optCurrentFoil
            // 
            resources.ApplyResources(this.optCurrentFoil, "optCurrentFoil");
            this.optCurrentFoil.Name = "optCurrentFoil";
            this.optCurrentFoil.TabStop = true;
            this.optCurrentFoil.UseVisualStyleBackColor = true;
            // 
            // optSelectedWalls
            // 
            resources.ApplyResources(this.optSelectedWalls, "optSelectedWalls");
            this.optSelectedWalls.Name = "optSelectedWalls";
            this.optSelectedWalls.TabStop = true;
            this.optSelectedWalls.UseVisualStyleBackColor = true;
            // 
            // optCurrentBuilding
            // 
            resources.ApplyResources(this.optCurrentBuilding, "optCurrentBuilding");
            this.optCurrentBuilding.Name = "optCurrentBuilding";
            this.optCurrentBuilding.TabStop = true;
            this.optCurrentBuilding.UseVisualStyleBackColor = true;
            // 
            // optBuildings
            // 
            resources.ApplyResources(this.optBuildings, "optBuildings");
            this.optBuildings.Name = "optBuildings";
            this.optBuildings.TabStop = true;
            this.optBuildings.UseVisualStyleBackColor = true;
            // 
            // grpTransferredLayout
            // 
            this.grpTransferredLayout.Controls.Add(this.groupGridWallTypes);
            this.grpTransferredLayout.Controls.Add(this.grpLayer);
            resources.ApplyResources(this.grpTransferredLayout, "grpTransferredLayout");
            this.grpTransferredLayout.Name = "grpTransferredLayout";
            // 
            // groupGridWallTypes
            // 
            resources.ApplyResources(this.groupGridWallTypes, "groupGridWallTypes");
            this.groupGridWallTypes.Controls.Add(this.dgvWallTypes);
            this.groupGridWallTypes.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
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
            this.dgvWallTypes.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvWalls_CellMouseLeave);
            this.dgvWallTypes.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvWalls_DataError);
            this.dgvWallTypes.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvWalls_EditingControlShowing);
            this.dgvWallTypes.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvWallTypes_RowEnter);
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
            this.grpLayer.Controls.Add(this.dgvLayout);
            this.grpLayer.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.grpLayer.Name = "grpLayer";
            this.grpLayer.TabStop = false;
            // 
            // pbLayerPreview
            // 
            resources.ApplyResources(this.pbLayerPreview, "pbLayerPreview");
            this.pbLayerPreview.Name = "pbLayerPreview";
            this.pbLayerPreview.TabStop = false;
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
            this.clmWidth});
            resources.ApplyResources(this.dgvLayout, "dgvLayout");
            this.dgvLayout.MultiSelect = false;
            this.dgvLayout.Name = "dgvLayout";
            this.dgvLayout.ReadOnly = true;
            this.dgvLayout.RowHeadersVisible = false;
            this.dgvLayout.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLayout_CellClicked);
            this.dgvLayout.CellStateChanged += new System.Windows.Forms.DataGridViewCellStateChangedEventHandler(this.dgvLayout_CellStateChanged);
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
            // errorProvider
            // 
            this.errorProvider.ContainerControl = this;
            // 
            // WallTransferLayoutWizardPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpChooseScope);
            this.Controls.Add(this.grpTransferredLayout);
            this.Name = "WallTransferLayoutWizardPage";
            this.grpChooseScope.ResumeLayout(false);
            this.grpChooseScope.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpTransferredLayout)).EndInit();
            this.grpTransferredLayout.ResumeLayout(false);
            this.groupGridWallTypes.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvWallTypes)).EndInit();
            this.grpLayer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbLayerPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);

        }
	

        #endregion

	    private System.Windows.Forms.RadioButton optSelectedWalls;
	    private System.Windows.Forms.RadioButton optCurrentBuilding;
	    private System.Windows.Forms.RadioButton optBuildings;
	    private Infragistics.Win.Misc.UltraGroupBox grpTransferredLayout;
	    /// <summary>
	    /// The column order type, thickness, image is what WallTypeIndex and the Cells[2] lookups
	    /// rely on.
	    /// </summary>
	    private System.Windows.Forms.DataGridView dgvWallTypes;
	    private System.Windows.Forms.GroupBox grpLayer;
	    private System.Windows.Forms.DataGridView dgvLayout;
        private System.Windows.Forms.ErrorProvider errorProvider;
        private System.Windows.Forms.GroupBox groupGridWallTypes;
        private System.Windows.Forms.PictureBox pbLayerPreview;
        private System.Windows.Forms.GroupBox grpChooseScope;
        private System.Windows.Forms.RadioButton optCurrentStory;
        private System.Windows.Forms.RadioButton optCurrentFoil;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmWallType;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmWallThickness;
        private System.Windows.Forms.DataGridViewImageColumn clmLayerImage;
	    private System.Windows.Forms.DataGridViewTextBoxColumn clmLayerName;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmWidth;
    }
}
