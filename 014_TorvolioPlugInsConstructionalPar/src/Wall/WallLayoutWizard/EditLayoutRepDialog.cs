/*
 * Shows a wall layout's layers in a read-only grid and a graphical preview, lets the user edit
 * each layer's material fill style, and records whether and where that 2D representation should be
 * transferred. Initialize must be called first: it builds LayoutProps from the passed layout, adds
 * one grid row per layer and gives LayoutProps to the preview. Clicking a grid row or a preview
 * layer opens the fill-style dialog of the material at that layer's position, and an accepted edit
 * hands LayoutProps to the preview again. After closing, callers read LayoutProps,
 * Transfer2DRepOptions, OnlyIdentical and OnlySameType.
 */
using Torvolio.CaltaRa.Controls.Layer;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.PlugIns.ConstructionalParts.Resources;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CyCore;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    public class EditLayoutRepDialog : CyDialog
    {
        #region Fields
        #region private
        private IContainer components;
        private GroupBox grpLayer;
        private DataGridView dgvLayout;
        private DataGridViewTextBoxColumn clmLayerName;
        private DataGridViewTextBoxColumn clmWidth;
        private DataGridViewButtonColumn clmChangeRep;
        private LayoutPreview layoutPreview;
        private CheckBox chkTransfer2DRep;
        private GroupBox grpTransfer2DRep;
        private GroupBox grpChooseScope;
        private RadioButton optCurrentStory;
        private RadioButton optCurrentFoil;
        private RadioButton optSelectedWalls;
        private RadioButton optCurrentBuilding;
        private RadioButton optBuildings;
        private CheckBox chkTransferSameType;
        private CheckBox chkTransferIdentical;
        #endregion
        #endregion

        #region Constructor
        public EditLayoutRepDialog()
        {
            InitializeComponent();

            layoutPreview.AdjustRatio = true;
        }
        #endregion
            
        #region Methods
        #region public
        public void Initialize(BaseLayoutProperties layoutProps)
        {
            // Widths are converted and rounded through a clone of the unit at index 1 of the
            // global unit list, not through the list entry itself.
            Unit milliMeter = (Unit)GlobalConfig.Units[1].Clone();

            // Edits made through the grid and the preview go to this new instance built from the
            // argument, which LayoutProps exposes afterwards.
            LayoutProps = new BaseLayoutProperties(layoutProps);
            layoutPreview.LayoutProperties = LayoutProps;

            foreach (BaseLayer layoutLayer in layoutProps.Layers)
            {
                // One row per layer in layer order, so the row index equals the layer index: the
                // name, the width converted by the unit and rounded to its default decimal places,
                // and the button caption.
                dgvLayout.Rows.Add(new object[] { layoutLayer.Name, Util.Round(milliMeter.GetDefaultValue(layoutLayer.Width), milliMeter.DefaultDescription.DecimalPlaces), Strings.strEdit2DRep});
                ((DataGridViewButtonCell)dgvLayout.Rows[dgvLayout.Rows.Count - 1].Cells[2]).Value = Strings.strEdit2DRep;
            }

            // Buildings is the preselected scope; it only matters once the transfer box is ticked.
            optBuildings.Checked = true;
        }

        private void dgvLayout_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // InitializeComponent binds this handler to the grid's CellClick, so a click in any
            // column of a row opens the editor. Header clicks give row -1 and are ignored, as are
            // rows beyond the material count. A null material or fill style makes the comparison
            // false, so nothing opens.
            if ((e.RowIndex > -1) && (e.RowIndex < LayoutProps.Materials.Count))
            {
                if (LayoutProps.Materials[e.RowIndex]?.FillStyle?.ShowDialog() == DialogResult.OK)
                {
                    layoutPreview.LayoutProperties = LayoutProps;
                }
            }
        }
        #endregion

        #region public properties
        /// <summary>
        /// None when transfer is not ticked; otherwise the first checked scope in order,
        /// falling back to selected elements.
        /// </summary>
        public ItemListSearchOptions Transfer2DRepOptions
        {
            get
            {
                if (!chkTransfer2DRep.Checked)
                {
                    return ItemListSearchOptions.None;
                }

                // The options sit in one group box, so at most one of them is checked;
                // optSelectedWalls is not tested and leads to the final return.
                if (optBuildings.Checked)
                {
                    return ItemListSearchOptions.Buildings;
                }

                if (optCurrentBuilding.Checked)
                {
                    return ItemListSearchOptions.CurrentBuilding;
                }

                if (optCurrentStory.Checked)
                {
                    return ItemListSearchOptions.CurrentStory;
                }

                if (optCurrentFoil.Checked)
                {
                    return ItemListSearchOptions.CurrentFoil;
                }

                return ItemListSearchOptions.SelectedElements;
            }
        }

        public bool OnlyIdentical => chkTransferIdentical.Checked;

        public bool OnlySameType => chkTransferSameType.Checked;

        public BaseLayoutProperties LayoutProps { get; private set; }
        #endregion
        #endregion

        #region EventHandling
        #region private
        /// <summary>
        /// The scope group and both filter boxes can be used only while transfer is ticked, and
        /// their values are read only then.
        /// </summary>
        private void chkTransfer2DRep_CheckedChanged(object sender, EventArgs args)
        {
            grpChooseScope.Enabled = chkTransfer2DRep.Checked;
            chkTransferIdentical.Enabled = chkTransfer2DRep.Checked;
            chkTransferSameType.Enabled = chkTransfer2DRep.Checked;
        }

        /// <summary>
        /// The preview passes the clicked layer as sender, and its position in Layers picks the
        /// material, so Layers and Materials must line up by index. A layer that is not found gives
        /// -1 and is skipped.
        /// </summary>
        private void layoutPreview_LayerSelected(object sender, EventArgs args)
        {
            BaseLayer sendingLayer = sender as BaseLayer;
            if (sendingLayer != null)
            {
                int idx = LayoutProps.Layers.IndexOf(sendingLayer);
                if ((idx >= 0) && (idx < LayoutProps.Materials.Count) && (LayoutProps.Materials[idx]?.FillStyle!=null) && (LayoutProps.Materials[idx]?.FillStyle.ShowDialog() == DialogResult.OK))
                {
                    layoutPreview.LayoutProperties = LayoutProps;
                }
            }
        }
        #endregion
        #endregion

        #region Overrides
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion

        #region Designer
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(EditLayoutRepDialog));
            grpLayer = new GroupBox();
            layoutPreview = new LayoutPreview();
            dgvLayout = new DataGridView();
            clmLayerName = new DataGridViewTextBoxColumn();
            clmWidth = new DataGridViewTextBoxColumn();
            clmChangeRep = new DataGridViewButtonColumn();
            chkTransfer2DRep = new CheckBox();
            grpTransfer2DRep = new GroupBox();
            chkTransferIdentical = new CheckBox();
            chkTransferSameType = new CheckBox();
            grpChooseScope = new GroupBox();
            optCurrentStory = new RadioButton();
            optCurrentFoil = new RadioButton();
            optSelectedWalls = new RadioButton();
            optCurrentBuilding = new RadioButton();
            optBuildings = new RadioButton();
            grpLayer.SuspendLayout();
            ((ISupportInitialize)layoutPreview).BeginInit();
            ((ISupportInitialize)dgvLayout).BeginInit();
            grpTransfer2DRep.SuspendLayout();
            grpChooseScope.SuspendLayout();
            SuspendLayout();
            // 
            // grpLayer
            // 
            grpLayer.Controls.Add(layoutPreview);
            grpLayer.Controls.Add(dgvLayout);
            resources.ApplyResources(grpLayer, "grpLayer");
            grpLayer.Name = "grpLayer";
            grpLayer.TabStop = false;
            // 
            // layoutPreview
            // 
            layoutPreview.BackColor = System.Drawing.Color.White;
            layoutPreview.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(layoutPreview, "layoutPreview");
            layoutPreview.Name = "layoutPreview";
            layoutPreview.LayerSelected += layoutPreview_LayerSelected;
            // 
            // dgvLayout
            // 
            dgvLayout.AllowUserToAddRows = false;
            dgvLayout.AllowUserToDeleteRows = false;
            dgvLayout.AllowUserToResizeColumns = false;
            dgvLayout.AllowUserToResizeRows = false;
            dgvLayout.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells;
            dgvLayout.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            dgvLayout.BorderStyle = BorderStyle.None;
            dgvLayout.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dgvLayout.Columns.AddRange(new DataGridViewColumn[] { clmLayerName, clmWidth, clmChangeRep });
            resources.ApplyResources(dgvLayout, "dgvLayout");
            dgvLayout.MultiSelect = false;
            dgvLayout.Name = "dgvLayout";
            dgvLayout.ReadOnly = true;
            dgvLayout.RowHeadersVisible = false;
            dgvLayout.CellClick += dgvLayout_CellContentClick;
            // 
            // clmLayerName
            // 
            resources.ApplyResources(clmLayerName, "clmLayerName");
            clmLayerName.Name = "clmLayerName";
            clmLayerName.ReadOnly = true;
            // 
            // clmWidth
            // 
            resources.ApplyResources(clmWidth, "clmWidth");
            clmWidth.Name = "clmWidth";
            clmWidth.ReadOnly = true;
            // 
            // clmChangeRep
            // 
            resources.ApplyResources(clmChangeRep, "clmChangeRep");
            clmChangeRep.Name = "clmChangeRep";
            clmChangeRep.ReadOnly = true;
            clmChangeRep.Resizable = DataGridViewTriState.True;
            clmChangeRep.SortMode = DataGridViewColumnSortMode.Automatic;
            // 
            // chkTransfer2DRep
            // 
            resources.ApplyResources(chkTransfer2DRep, "chkTransfer2DRep");
            chkTransfer2DRep.Name = "chkTransfer2DRep";
            chkTransfer2DRep.UseVisualStyleBackColor = true;
            chkTransfer2DRep.CheckedChanged += chkTransfer2DRep_CheckedChanged;
            // 
            // grpTransfer2DRep
            // 
            grpTransfer2DRep.Controls.Add(chkTransferIdentical);
            grpTransfer2DRep.Controls.Add(chkTransferSameType);
            grpTransfer2DRep.Controls.Add(grpChooseScope);
            grpTransfer2DRep.Controls.Add(chkTransfer2DRep);
            resources.ApplyResources(grpTransfer2DRep, "grpTransfer2DRep");
            grpTransfer2DRep.Name = "grpTransfer2DRep";
            grpTransfer2DRep.TabStop = false;
            // 
            // chkTransferIdentical
            // 
            resources.ApplyResources(chkTransferIdentical, "chkTransferIdentical");
            chkTransferIdentical.Name = "chkTransferIdentical";
            chkTransferIdentical.UseVisualStyleBackColor = true;
            // 
            // chkTransferSameType
            // 
            resources.ApplyResources(chkTransferSameType, "chkTransferSameType");
            chkTransferSameType.Name = "chkTransferSameType";
            chkTransferSameType.UseVisualStyleBackColor = true;
            // 
            // grpChooseScope
            // 
            grpChooseScope.Controls.Add(optCurrentStory);
            grpChooseScope.Controls.Add(optCurrentFoil);
            grpChooseScope.Controls.Add(optSelectedWalls);
            grpChooseScope.Controls.Add(optCurrentBuilding);
            grpChooseScope.Controls.Add(optBuildings);
            resources.ApplyResources(grpChooseScope, "grpChooseScope");
            grpChooseScope.Name = "grpChooseScope";
            grpChooseScope.TabStop = false;
            // 
            // optCurrentStory
            // 
            resources.ApplyResources(optCurrentStory, "optCurrentStory");
            optCurrentStory.Name = "optCurrentStory";
            optCurrentStory.TabStop = true;
            optCurrentStory.UseVisualStyleBackColor = true;
            // 
            // optCurrentFoil
            // 
            resources.ApplyResources(optCurrentFoil, "optCurrentFoil");
            optCurrentFoil.Name = "optCurrentFoil";
            optCurrentFoil.TabStop = true;
            optCurrentFoil.UseVisualStyleBackColor = true;
            // 
            // optSelectedWalls
            // 
            resources.ApplyResources(optSelectedWalls, "optSelectedWalls");
            optSelectedWalls.Name = "optSelectedWalls";
            optSelectedWalls.TabStop = true;
            optSelectedWalls.UseVisualStyleBackColor = true;
            // 
            // optCurrentBuilding
            // 
            resources.ApplyResources(optCurrentBuilding, "optCurrentBuilding");
            optCurrentBuilding.Name = "optCurrentBuilding";
            optCurrentBuilding.TabStop = true;
            optCurrentBuilding.UseVisualStyleBackColor = true;
            // 
            // optBuildings
            // 
            resources.ApplyResources(optBuildings, "optBuildings");
            optBuildings.Name = "optBuildings";
            optBuildings.TabStop = true;
            optBuildings.UseVisualStyleBackColor = true;
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(grpTransfer2DRep);
            Controls.Add(grpLayer);
            Name = "EditLayoutRepDialog";
            Controls.SetChildIndex(grpLayer, 0);
            Controls.SetChildIndex(grpTransfer2DRep, 0);
            grpLayer.ResumeLayout(false);
            ((ISupportInitialize)layoutPreview).EndInit();
            ((ISupportInitialize)dgvLayout).EndInit();
            grpTransfer2DRep.ResumeLayout(false);
            grpTransfer2DRep.PerformLayout();
            grpChooseScope.ResumeLayout(false);
            grpChooseScope.PerformLayout();
            ResumeLayout(false);
        }
        #endregion
    }
}
