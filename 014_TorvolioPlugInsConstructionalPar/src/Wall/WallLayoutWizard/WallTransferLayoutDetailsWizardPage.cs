using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinToolTip;

using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;

using Point = System.Drawing.Point;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    /// <summary>
    /// Represents a wizard dialog that enables to adjust walls of a generated wall layout.
    /// </summary>
    /// <seealso cref="Torvolio.CyGUI.Base.CyWizardPage" />
    public class WallTransferLayoutDetailsWizardPage : CyWizardPage
    {
        private readonly Unit _auPanels = (Unit)GlobalConfig.Units[1].Clone();

        private TransferWallLayoutData _layout;

        #region -  Methods  -

        /// <summary>
        /// Creates an instance of <see cref="WallTransferLayoutDetailsWizardPage"/> class.
        /// </summary>
        public WallTransferLayoutDetailsWizardPage()
        {
            InitializeComponent();
        }

        public override void OnPageActivated(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
        {
            var wizardPage = (WallTransferLayoutWizardPage)ParentWizard.WizardPages[0];
            _layout = wizardPage.wallLayoutData;

            CreateLayoutList();

            base.OnPageActivated(sender, cea);
            UpdateDialogData(false);
        }

        private void CreateLayoutList()
        {
            dgvTargetWalls.Rows.Clear();

            _layout?.ComputeWalls(null);

            if (_layout != null && _layout.WallLayoutTypes.Count > 0)
            {
                for (int i = 0; i < _layout.WallLayoutTypes.Count; i++)
                {
                    if (i != _layout.SourceIndex)
                    {
                        var layoutType = _layout.WallLayoutTypes[i];

                        dgvTargetWalls.Rows.Add(BaseWallProperties.GetTypeDescription((int)layoutType.WallType),
                                                layoutType.Thickness,
                                                layoutType.LayoutProps.CreatePreviewImage(pbSourceLayerPreview.Width,
                                                                                          pbSourceLayerPreview.Height,
                                                                                          true,
                                                                                          pbSourceLayerPreview.Width,
                                                                                          pbSourceLayerPreview.Height));
                    }
                }
            }
            if (dgvTargetWalls.Rows.Count == 0)
            {
                return;
            }

            dgvTargetWalls.Rows[0].Selected = true;
            _layout.CurrentIndex = _layout.SourceIndex != 0 ? 0 : 1;

            FillSourceLayoutLists(_layout.SourceIndex);
            FillTargetLayoutLists(_layout.CurrentIndex);
        }

        private void FillTargetLayoutLists(int index)
        {
            dgvOldLayout.Rows.Clear();

            foreach (var layer in _layout.WallLayoutTypes[index].LayoutProps.Layers)
            {
                dgvOldLayout.Rows.Add(layer.Name, Util.Round(_auPanels.GetDefaultValue(layer.Width), _auPanels.DefaultDescription.DecimalPlaces), false);
            }
        }

        private void FillSourceLayoutLists(int index)
        {
            dgvNewLayout.Rows.Clear();

            foreach (var layer in _layout.WallLayoutTypes[index].LayoutProps.Layers)
            {
                dgvNewLayout.Rows.Add(layer.Name, Util.Round(_auPanels.GetDefaultValue(layer.Width), _auPanels.DefaultDescription.DecimalPlaces), false);
            }
        }

        private void DGVNewWallSelected(object sender, DataGridViewCellEventArgs e)
        {
            _layout.CurrentIndex = e.RowIndex >= _layout.SourceIndex ? e.RowIndex + 1 : e.RowIndex;

            var oldSourceImage = pbSourceLayerPreview.Image;
            var oldNewImage = pbNewLayerPreview.Image;

            pbSourceLayerPreview.Image = _layout.WallLayoutTypes[_layout.SourceIndex].LayoutProps.CreatePreviewImage(pbSourceLayerPreview.Width,
                                                                                                                     pbSourceLayerPreview.Height,
                                                                                                                     true,
                                                                                                                     pbSourceLayerPreview.Width,
                                                                                                                     pbSourceLayerPreview.Height);
            pbNewLayerPreview.Image = _layout.WallLayoutTypes[_layout.CurrentIndex].LayoutProps.CreatePreviewImage(pbSourceLayerPreview.Width,
                                                                                                                 pbSourceLayerPreview.Height,
                                                                                                                 true,
                                                                                                                 pbSourceLayerPreview.Width,
                                                                                                                 pbSourceLayerPreview.Height);

            oldSourceImage?.Dispose();
            oldNewImage?.Dispose();

            FillTargetLayoutLists(_layout.CurrentIndex);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.None;
            }

            if (_layout == null)
            {
                return UpdateDialogDataResult.Cancel;
            }

            updatingDialogData = true;

            UpdateDialogDataResult result;
            var targetWall = _layout.WallLayoutTypes[_layout.CurrentIndex];

            try
            {
                if (updateDialogData)
                {
                    if (grpAdjustment.Enabled)
                    {
                        targetWall.AdjustmentType = optLayer.Checked ? CenterlineAdjustmentType.Adhere
                            : optAxis.Checked ? CenterlineAdjustmentType.Center
                                : optInner.Checked ? CenterlineAdjustmentType.Inner
                                : CenterlineAdjustmentType.Outer;
                    }

                    result = UpdateDialogDataResult.SuccessAndStop;
                }
                else
                {
                    if (grpAdjustment.Enabled)
                    {
                        optAxis.Checked = targetWall.AdjustmentType == CenterlineAdjustmentType.Center;
                        optLayer.Checked = targetWall.AdjustmentType == CenterlineAdjustmentType.Adhere;
                        optInner.Checked = targetWall.AdjustmentType == CenterlineAdjustmentType.Inner;
                        optOuter.Checked = targetWall.AdjustmentType == CenterlineAdjustmentType.Outer;
                    }

                    result = UpdateDialogDataResult.Success;
                }
            }
            finally
            {
                updatingDialogData = false;
            }

            return result;
        }

        private void CheckBaseChanged(object sender, EventArgs e)
        {
            OnWizardPageChanged(sender, e);
        }

        private void DataGridViewCellStateChanged(object sender, DataGridViewCellStateChangedEventArgs e)
        {
            dgvNewLayout.ClearSelection();
            dgvOldLayout.ClearSelection();
        }

        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor verändert werden.
        /// </summary>
        [GeneratedCode("System.Windows.Forms.Design", "16.0.0.0")]
        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(WallTransferLayoutDetailsWizardPage));
            var resources_1 = new DataGridViewCellStyle();
            var resources_2 = new DataGridViewCellStyle();
            this.grpWall = new System.Windows.Forms.GroupBox();
            this.dgvTargetWalls = new System.Windows.Forms.DataGridView();
            this.nameOfWall = ((System.Windows.Forms.DataGridViewTextBoxColumn)(new System.Windows.Forms.DataGridViewTextBoxColumn()));
            this.nameOfLayout = ((System.Windows.Forms.DataGridViewTextBoxColumn)(new System.Windows.Forms.DataGridViewTextBoxColumn()));
            this.preview = ((System.Windows.Forms.DataGridViewImageColumn)(new System.Windows.Forms.DataGridViewImageColumn()));
            this.grpLayer = new System.Windows.Forms.GroupBox();
            this.grpAdjustment = new System.Windows.Forms.GroupBox();
            this.optLayer = new System.Windows.Forms.RadioButton();
            this.optInner = new System.Windows.Forms.RadioButton();
            this.optAxis = new System.Windows.Forms.RadioButton();
            this.optOuter = new System.Windows.Forms.RadioButton();
            this.label2 = new System.Windows.Forms.Label();
            this.label = new System.Windows.Forms.Label();
            this.pbNewLayerPreview = new System.Windows.Forms.PictureBox();
            this.dgvOldLayout = new System.Windows.Forms.DataGridView();
            this.clmLayer0 = ((System.Windows.Forms.DataGridViewTextBoxColumn)(new System.Windows.Forms.DataGridViewTextBoxColumn()));
            this.clmWidth0 = ((System.Windows.Forms.DataGridViewTextBoxColumn)(new System.Windows.Forms.DataGridViewTextBoxColumn()));
            this.pbSourceLayerPreview = new System.Windows.Forms.PictureBox();
            this.dgvNewLayout = new System.Windows.Forms.DataGridView();
            this.clmLayerName = ((System.Windows.Forms.DataGridViewTextBoxColumn)(new System.Windows.Forms.DataGridViewTextBoxColumn()));
            this.clmWidth = ((System.Windows.Forms.DataGridViewTextBoxColumn)(new System.Windows.Forms.DataGridViewTextBoxColumn()));
            this.grpWall.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvTargetWalls)).BeginInit();
            this.grpLayer.SuspendLayout();
            this.grpAdjustment.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbNewLayerPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvOldLayout)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbSourceLayerPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvNewLayout)).BeginInit();
            this.SuspendLayout();
            // 
            // grpWall
            // 
            this.grpWall.Controls.Add(this.dgvTargetWalls);
            this.grpWall.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            resources.ApplyResources(this.grpWall, "groupBox1");
            this.grpWall.Name = "groupBox1";
            this.grpWall.TabStop = false;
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
            this.nameOfWall,
            this.nameOfLayout,
            this.preview});
            this.dgvTargetWalls.MultiSelect = false;
            this.dgvTargetWalls.Name = "dgvTargetWalls";
            this.dgvTargetWalls.ReadOnly = true;
            this.dgvTargetWalls.RowHeadersVisible = false;
            this.dgvTargetWalls.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.DGVNewWallSelected);
            // 
            // nameOfWall
            // 
            resources.ApplyResources(this.nameOfWall, "dataGridViewTextBoxColumn1");
            this.nameOfWall.Name = "dataGridViewTextBoxColumn1";
            this.nameOfWall.ReadOnly = true;
            // 
            // nameOfLayout
            // 
            resources.ApplyResources(this.nameOfLayout, "dataGridViewTextBoxColumn2");
            this.nameOfLayout.Name = "dataGridViewTextBoxColumn2";
            this.nameOfLayout.ReadOnly = true;
            // 
            // preview
            // 
            resources.ApplyResources(this.preview, "dataGridViewImageColumn1");
            this.preview.Name = "dataGridViewImageColumn1";
            this.preview.ReadOnly = true;
            this.preview.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.preview.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // grpLayer
            // 
            this.grpLayer.Controls.Add(this.grpAdjustment);
            this.grpLayer.Controls.Add(this.label2);
            this.grpLayer.Controls.Add(this.label);
            this.grpLayer.Controls.Add(this.pbNewLayerPreview);
            this.grpLayer.Controls.Add(this.dgvOldLayout);
            this.grpLayer.Controls.Add(this.pbSourceLayerPreview);
            this.grpLayer.Controls.Add(this.dgvNewLayout);
            this.grpLayer.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            resources.ApplyResources(this.grpLayer, "grpLayer");
            this.grpLayer.Name = "grpLayer";
            this.grpLayer.TabStop = false;
            // 
            // grpAdjustment
            // 
            resources.ApplyResources(this.grpAdjustment, "grpAdjustment");
            this.grpAdjustment.Controls.Add(this.optLayer);
            this.grpAdjustment.Controls.Add(this.optInner);
            this.grpAdjustment.Controls.Add(this.optAxis);
            this.grpAdjustment.Controls.Add(this.optOuter);
            this.grpAdjustment.Name = "grpAdjustment";
            this.grpAdjustment.TabStop = false;
            // 
            // optLayer
            // 
            resources.ApplyResources(this.optLayer, "optLayer");
            this.optLayer.Name = "optLayer";
            this.optLayer.TabStop = true;
            this.optLayer.UseVisualStyleBackColor = true;
            this.optLayer.CheckedChanged += new System.EventHandler(this.CheckBaseChanged);
            // 
            // optInner
            // 
            resources.ApplyResources(this.optInner, "optInner");
            this.optInner.Name = "optInner";
            this.optInner.TabStop = true;
            this.optInner.UseVisualStyleBackColor = true;
            this.optInner.CheckedChanged += new System.EventHandler(this.CheckBaseChanged);
            // 
            // optAxis
            // 
            resources.ApplyResources(this.optAxis, "optAxis");
            this.optAxis.Name = "optAxis";
            this.optAxis.TabStop = true;
            this.optAxis.UseVisualStyleBackColor = true;
            this.optAxis.CheckedChanged += new System.EventHandler(this.CheckBaseChanged);
            // 
            // optOuter
            // 
            resources.ApplyResources(this.optOuter, "optOuter");
            this.optOuter.Name = "optOuter";
            this.optOuter.TabStop = true;
            this.optOuter.UseVisualStyleBackColor = true;
            this.optOuter.CheckedChanged += new System.EventHandler(this.CheckBaseChanged);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label
            // 
            resources.ApplyResources(this.label, "lblLayoutSource");
            this.label.Name = "lblLayoutSource";
            // 
            // pbNewLayerPreview
            // 
            resources.ApplyResources(this.pbNewLayerPreview, "pbNewLayerPreview");
            this.pbNewLayerPreview.Name = "pbNewLayerPreview";
            this.pbNewLayerPreview.TabStop = false;
            // 
            // dgvOldLayout
            // 
            this.dgvOldLayout.AllowUserToAddRows = false;
            this.dgvOldLayout.AllowUserToDeleteRows = false;
            this.dgvOldLayout.AllowUserToResizeColumns = false;
            this.dgvOldLayout.AllowUserToResizeRows = false;
            resources.ApplyResources(this.dgvOldLayout, "dgvOldLayout");
            this.dgvOldLayout.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
            this.dgvOldLayout.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            this.dgvOldLayout.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgvOldLayout.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvOldLayout.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmLayer0,
            this.clmWidth0});
            resources_1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            resources_1.BackColor = System.Drawing.SystemColors.ControlLight;
            resources_1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            resources_1.ForeColor = System.Drawing.SystemColors.ControlText;
            resources_1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            resources_1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            resources_1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvOldLayout.DefaultCellStyle = resources_1;
            this.dgvOldLayout.MultiSelect = false;
            this.dgvOldLayout.Name = "dgvOldLayout";
            this.dgvOldLayout.ReadOnly = true;
            this.dgvOldLayout.RowHeadersVisible = false;
            this.dgvOldLayout.CellStateChanged += new System.Windows.Forms.DataGridViewCellStateChangedEventHandler(this.DataGridViewCellStateChanged);
            // 
            // clmLayer0
            // 
            resources.ApplyResources(this.clmLayer0, "dataGridViewTextBoxColumn3");
            this.clmLayer0.Name = "dataGridViewTextBoxColumn3";
            this.clmLayer0.ReadOnly = true;
            // 
            // clmWidth0
            // 
            resources.ApplyResources(this.clmWidth0, "dataGridViewTextBoxColumn4");
            this.clmWidth0.Name = "dataGridViewTextBoxColumn4";
            this.clmWidth0.ReadOnly = true;
            // 
            // pbSourceLayerPreview
            // 
            resources.ApplyResources(this.pbSourceLayerPreview, "pbSourceLayerPreview");
            this.pbSourceLayerPreview.Name = "pbSourceLayerPreview";
            this.pbSourceLayerPreview.TabStop = false;
            // 
            // dgvNewLayout
            // 
            this.dgvNewLayout.AllowUserToAddRows = false;
            this.dgvNewLayout.AllowUserToDeleteRows = false;
            this.dgvNewLayout.AllowUserToResizeColumns = false;
            this.dgvNewLayout.AllowUserToResizeRows = false;
            resources.ApplyResources(this.dgvNewLayout, "dgvNewLayout");
            this.dgvNewLayout.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
            this.dgvNewLayout.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            this.dgvNewLayout.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgvNewLayout.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvNewLayout.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmLayerName,
            this.clmWidth});
            resources_2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            resources_2.BackColor = System.Drawing.SystemColors.ControlLight;
            resources_2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            resources_2.ForeColor = System.Drawing.SystemColors.ControlText;
            resources_2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            resources_2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            resources_2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvNewLayout.DefaultCellStyle = resources_2;
            this.dgvNewLayout.MultiSelect = false;
            this.dgvNewLayout.Name = "dgvNewLayout";
            this.dgvNewLayout.ReadOnly = true;
            this.dgvNewLayout.RowHeadersVisible = false;
            this.dgvNewLayout.CellStateChanged += new System.Windows.Forms.DataGridViewCellStateChangedEventHandler(this.DataGridViewCellStateChanged);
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
            // WallTransferLayoutDetailsWizardPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpLayer);
            this.Controls.Add(this.grpWall);
            this.Name = "WallTransferLayoutDetailsWizardPage";
            this.grpWall.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvTargetWalls)).EndInit();
            this.grpLayer.ResumeLayout(false);
            this.grpLayer.PerformLayout();
            this.grpAdjustment.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbNewLayerPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvOldLayout)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbSourceLayerPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvNewLayout)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;
        private System.Windows.Forms.GroupBox grpWall;
        private System.Windows.Forms.GroupBox grpLayer;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label;
        private System.Windows.Forms.DataGridView dgvNewLayout;
        private System.Windows.Forms.DataGridView dgvTargetWalls;
        private System.Windows.Forms.PictureBox pbNewLayerPreview;
        private System.Windows.Forms.DataGridView dgvOldLayout;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmLayerName;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmWidth;
        private System.Windows.Forms.PictureBox pbSourceLayerPreview;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmLayer0;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmWidth0;
        private System.Windows.Forms.GroupBox grpAdjustment;
        private System.Windows.Forms.RadioButton optLayer;
        private System.Windows.Forms.RadioButton optInner;
        private System.Windows.Forms.RadioButton optAxis;
        private System.Windows.Forms.RadioButton optOuter;
        private System.Windows.Forms.DataGridViewTextBoxColumn nameOfWall;
        private System.Windows.Forms.DataGridViewTextBoxColumn nameOfLayout;
        private System.Windows.Forms.DataGridViewImageColumn preview;
        #endregion
    }
}
