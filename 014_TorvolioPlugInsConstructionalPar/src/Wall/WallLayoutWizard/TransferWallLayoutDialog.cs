/*
 * Shows a dialog for transferring a wall's layer layout onto another wall layout type, next to a
 * small cloneable record of a chosen wall type. Initialize must run first: it builds LayoutProps
 * from the given layout, creates the EditWallLayoutData, and fills the target grid with every
 * computed wall layout type except the one holding the source wall. Entering a target row stores
 * its WallLayoutType in targetType, and the adjustment radio buttons write their
 * CenterlineAdjustmentType straight into that object. Clicking a layer in the layer grid or the
 * preview opens that layer's fill style dialog. Callers read the outcome through TargetType,
 * CenterLineAdjustment and Transfer2DRepOptions.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Controls.Layer;
using Torvolio.PrilaZo;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    /// <summary>
    /// Holds one wall type choice with its thickness plus one layer's index, name and thickness;
    /// Clone goes through the copy constructor, so the clone carries the same property values.
    /// </summary>
    public class ChosenWallType : ICloneable
    {

        public ChosenWallType(WallType wallType, double thickness, int layerIndex, string layerName,
            double layerThickness)
        {
            WallType = wallType;
            Thickness = thickness;
            LayerIndex = layerIndex;
            LayerName = layerName;
            LayerThickness = layerThickness;
        }


        /// <summary>
        /// Leaves every property at its type's default value.
        /// </summary>
        public ChosenWallType()
        {
            
        }
        /// <summary>
        /// source is dereferenced for each property, so it must not be null.
        /// </summary>
        public ChosenWallType(ChosenWallType source)
        {
            WallType = source.WallType;
            Thickness = source.Thickness;
            LayerIndex = source.LayerIndex;
            LayerName = source.LayerName;
            LayerThickness = source.LayerThickness;
        }

        public WallType WallType { get; set; }
        public double Thickness { get; set; }
        public int LayerIndex { get; set; }
        public string LayerName { get; set; }
        public double LayerThickness { get; set; }

        public object Clone()
        {
            return new ChosenWallType(this);
        }

    }

    /// <summary>
    /// Dialog zur Übertragung des Wandlayouts.
    /// </summary>

    public class TransferWallLayoutDialog : CyDialog
    {
        #region Members

        /// <summary>
        /// Created in Initialize and null until then, which is why UpdateTargetData reaches it only
        /// through null-conditional calls.
        /// </summary>
        private EditWallLayoutData editData;
        /// <summary>
        /// Wall layout type of the currently entered target row; OptionSelectionChanged writes the
        /// adjustment into it, so it has to be set before any adjustment option changes.
        /// </summary>
        private WallLayoutType targetType;

        private System.ComponentModel.IContainer components;
        private GroupBox grpLayer;
        private DataGridView dgvLayout;
        private LayoutPreview layoutPreview;
        private GroupBox grpTransfer2DRep;
        private Panel pnlLayoutPos;
        private RadioButton optInner;
        private RadioButton optLayer;
        private RadioButton optOuter;
        private RadioButton optAxis;
        private DataGridView dgvTargetWalls;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private DataGridViewImageColumn dataGridViewImageColumn1;
        private GroupBox grpChooseScope;
        private RadioButton optCurrentStory;
        private RadioButton optCurrentFoil;
        private RadioButton optSelectedWalls;
        private RadioButton optCurrentBuilding;
        private RadioButton optBuildings;
        private DataGridViewTextBoxColumn clmLayerName;
        private DataGridViewTextBoxColumn clmWidth;
        private GroupBox grpAdjustment;
        #endregion

        #region Construction and Destruction

        /// <summary>
        /// Initalisiert eine neue Instanz der TransferWallLayoutDialog-Klasse.
        /// </summary>
        public TransferWallLayoutDialog()
            : base()
        {
            InitializeComponent();

            layoutPreview.AdjustRatio = true;
            dgvTargetWalls.ReadOnly = true;
            dgvLayout.ReadOnly = true;



        }

        /// <summary>
        /// Gibt die verwendeten Ressourcen frei.
        /// </summary>
        /// <param name="disposing"><see langword="true" />, wenn verwaltete Ressourcen gelöscht werden sollen,
        /// andernfalls <see langword="false" />.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }


        #endregion

        #region Event Handlers

        /// <summary>
        /// EditBoxTextChanged-Ereignis.
        /// </summary>
        /// <param name="sender">Verursacher des Ereignisses.</param>
        /// <param name="e">Ereignisinformationen.</param>
        private void EditBoxTextChanged(object sender, EventArgs e)
        {
            UpdateTargetData();
        }
        #endregion

        #region Dialog Initialization and Finish

        /// <summary>
        /// Order matters here: UpdateTargetData runs before the radio buttons are checked, because
        /// checking optAxis raises OptionSelectionChanged, which writes into targetType.
        /// </summary>
        public void Initialize(BaseLayoutProperties layoutProps)
        {
            Unit Unit1 = (Unit)GlobalConfig.Units[1].Clone();   // Dezimalanzahl im eingestellten Tab holen.


            // The dialog edits and previews LayoutProps, while the layer rows further down are
            // read from the layoutProps argument itself.
            LayoutProps = new BaseLayoutProperties(layoutProps);
            
            // Starts with the Buildings search option, matching the scope option checked right
            // after.
            editData = new EditWallLayoutData(ItemListSearchOptions.Buildings);
            UpdateTargetData();
            optBuildings.Checked = true;
            optAxis.Checked = true;
            optLayer.Enabled = false;

            //Tranferoptionen setzen

            BaseWall baseWall = this.LayoutProps.Parent as BaseWall;


            // Selected walls become a choosable scope only if the parent is a wall and the
            // document selection holds at least one other wall that is neither a strip foundation
            // nor a bearer; the loop stops at the first such wall.
            if (baseWall != null)
            {
                optSelectedWalls.Enabled = false;

                foreach (var obj in baseWall.Document.SelectedObjects)
                {
                    if (obj is BaseWall && (obj is BaseStripFoundation == false) && (obj is BaseBearer == false) &&
                        obj != baseWall)
                    {

                        optSelectedWalls.Enabled = true;
                        break;
                    }
                }

            }

            layoutPreview.LayoutProperties = LayoutProps;
            // Rows are added in layer order, so a row index equals a layer index, which
            // dgvLayer_CellClick relies on; the width is converted by Unit1 and rounded to its
            // configured decimal places.
            foreach (var layer in layoutProps.Layers)
            {
                dgvLayout.Rows.Add(new object[]
                {
                    layer.Name, Torvolio.CyMath.Util.Round(Unit1.GetDefaultValue(layer.Width), Unit1.DefaultDescription.DecimalPlaces)
                });
            }

            // Leaves no layer row selected after the grid has been filled.
            dgvLayout.ClearSelection();


        }

        private void SelectWallTypeRow(int rowIndex)
        {
        }

        /// <summary>
        /// Rebuilds the target list. Example: with three computed types where the source wall
        /// belongs to type 1, rows are added for types 0 and 2, index becomes 1 and row 0, tagged
        /// with type 0, becomes the target.
        /// </summary>
        private void UpdateTargetData()
        {
            dgvTargetWalls.Rows.Clear();
            editData?.ComputeWalls((LayoutProps.Parent as BaseWall));
            //
            int index = 0;
            if (editData?.WallLayoutTypes.Count > 0)
            {

                for (int i = 0; i < editData.WallLayoutTypes.Count; i++)
                {
                    WallLayoutType wallLayoutType = editData.WallLayoutTypes[i];
                    // The type containing the source wall is not listed; each row keeps its type.
                    if (wallLayoutType.Walls.Contains(LayoutProps.Parent as BaseWall))
                    {
                        index = i;
                    }
                    else
                    {
                        int row = dgvTargetWalls.Rows.Add(new object[]
                        {
                            BaseWallProperties.GetTypeDescription((int)wallLayoutType.WallType),
                            wallLayoutType.Thickness,
                            wallLayoutType.LayoutProps.CreatePreviewImage(100, 100, true, 100, 100)
                        });
                        // The Tag carries the type because skipping the source wall's type shifts
                        // row positions against list positions.
                        dgvTargetWalls.Rows[row].Tag = wallLayoutType;
                    }
                }
            }

            // The first row becomes the target whatever index was found above.
            dgvTargetWalls.Rows[0].Selected = true;
            targetType = (WallLayoutType)dgvTargetWalls.Rows[0].Tag;
            SelectWallTypeRow(index);
        }

        /// <summary>
        /// The row index is used directly as layer index, and the layer is passed as sender so grid
        /// clicks and preview clicks run through the same LayerSelected logic.
        /// </summary>
        private void dgvLayer_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            LayerSelected(LayoutProps.Layers[e.RowIndex], e);
        }
        /// <summary>
        /// Wired to RowEnter, so the target follows whichever row the user moves onto, read back
        /// from the row's Tag.
        /// </summary>
        private void dgvTargetWalls_SelectionChanged(object sender, DataGridViewCellEventArgs e)
        {
            SelectWallTypeRow(e.RowIndex);
            targetType = (WallLayoutType)dgvTargetWalls.Rows[e.RowIndex].Tag;
        }

        /// <summary>
        /// LayerSelected-Ereignis.
        /// </summary>
        /// <param name="sender">Verursacher des Ereignisses.</param>
        /// <param name="e">Ereignisinformationen.</param>
        private void LayerSelected(object sender, EventArgs e)
        {
            BaseLayer layer = sender as BaseLayer;

            if (layer != null)
            {
                int index = LayoutProps.Layers.IndexOf(layer);

                // Materials are matched to layers by position; layers without a material at the
                // same index are skipped.
                if ((index >= 0) &&
                    (index < LayoutProps.Materials.Count))
                {
                    FillProperties fillProperties = LayoutProps.Materials[index]?.FillStyle;

                    if (fillProperties != null)
                    {
                        if (LayoutProps.Materials[index].FillStyle.ShowDialog() == DialogResult.OK)
                        {
                            // After the fill style is edited, LayoutProps is assigned to the
                            // preview again.
                            layoutPreview.LayoutProperties = LayoutProps;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// OptionSelectionChanged-Ereignis.
        /// </summary>
        /// <param name="sender">Verursacher des Ereignisses.</param>
        /// <param name="e">Ereignisinformationen.</param>
        private void OptionSelectionChanged(object sender, EventArgs e)
        {
            RadioButton optionButton = sender as RadioButton;
            if (optionButton != null)
            {
                // CheckedChanged also fires for the button being cleared, so only the newly
                // checked button updates the target.
                if (optionButton.Checked)
                {
                    if (sender != optLayer)
                    {
                        // Choosing any option other than optLayer clears the layer grid selection
                        // and disables optLayer.
                        dgvLayout.ClearSelection();
                        optLayer.Enabled = false;
                        if (sender == optOuter)
                        {
                            targetType.AdjustmentType = CenterlineAdjustmentType.Outer;
                        }
                        else if (sender == optInner)
                        {
                            targetType.AdjustmentType = CenterlineAdjustmentType.Inner;
                        }
                        else
                        {
                            targetType.AdjustmentType = CenterlineAdjustmentType.Axis;
                        }
                    }
                    else
                    {
                        targetType.AdjustmentType = CenterlineAdjustmentType.Layer;
                    }
                }
            }
        }

        private void dgvLayer_SelectionChanged(object sender, EventArgs e)
        {
        }
        #endregion

        #region Public properties

        /// <summary>
        /// Gibt die zu transferierenden Bezugswände zurück.
        /// </summary>
        public ItemListSearchOptions Transfer2DRepOptions
        {
            get
            {
                // Checked top-down; the final else covers optSelectedWalls and also the case where
                // no scope option is checked.
                if (optBuildings.Checked)
                {
                    return ItemListSearchOptions.Buildings;
                }
                
                else if (optCurrentBuilding.Checked)
                {
                    return ItemListSearchOptions.CurrentBuilding;
                }
                else if (optCurrentStory.Checked)
                {
                    return ItemListSearchOptions.CurrentStory;
                }
                else if (optCurrentFoil.Checked)
                {
                    return ItemListSearchOptions.CurrentFoil;
                }
                else
                {
                    return ItemListSearchOptions.SelectedElements;
                }
            }
        }

        /// <summary>
        /// Gibt ein Wall Layout zurück.
        /// </summary>
        public BaseLayoutProperties LayoutProps { get; private set; }

        public WallLayoutType TargetType
        {
            get { return targetType; }
        }

        /// <summary>
        /// Gibt die Art der Ausrichtung der Wand zur Mittelachse an.
        /// </summary>
        public CenterlineAdjustmentType CenterLineAdjustment
        {
            get
            {
                return GetAdjustmentType();
            }
        }

        private CenterlineAdjustmentType GetAdjustmentType()
        {
            // Tested in the order Layer, Axis, Inner; Outer is returned when none of these is
            // checked, including when no option is checked at all.
            if (optLayer.Checked)
            {
                return CenterlineAdjustmentType.Layer;
            }
            
            if (optAxis.Checked)
            {
                return CenterlineAdjustmentType.Axis;
            }
            
            if (optInner.Checked)
            {
                return CenterlineAdjustmentType.Inner;
            }

            return CenterlineAdjustmentType.Outer;
        }
        #endregion

        #region Designer generated code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TransferWallLayoutDialog));
            this.grpLayer = new System.Windows.Forms.GroupBox();
            this.dgvTargetWalls = new System.Windows.Forms.DataGridView();
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewImageColumn1 = new System.Windows.Forms.DataGridViewImageColumn();
            this.dgvLayout = new System.Windows.Forms.DataGridView();
            this.clmLayerName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmWidth = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.grpTransfer2DRep = new System.Windows.Forms.GroupBox();
            this.layoutPreview = new Torvolio.CaltaRa.Controls.Layer.LayoutPreview();
            this.pnlLayoutPos = new System.Windows.Forms.Panel();
            this.optInner = new System.Windows.Forms.RadioButton();
            this.optLayer = new System.Windows.Forms.RadioButton();
            this.optOuter = new System.Windows.Forms.RadioButton();
            this.optAxis = new System.Windows.Forms.RadioButton();
            this.grpChooseScope = new System.Windows.Forms.GroupBox();
            this.optCurrentStory = new System.Windows.Forms.RadioButton();
            this.optCurrentFoil = new System.Windows.Forms.RadioButton();
            this.optSelectedWalls = new System.Windows.Forms.RadioButton();
            this.optCurrentBuilding = new System.Windows.Forms.RadioButton();
            this.optBuildings = new System.Windows.Forms.RadioButton();
            this.grpAdjustment = new System.Windows.Forms.GroupBox();
            this.grpLayer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvTargetWalls)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).BeginInit();
            this.grpTransfer2DRep.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.layoutPreview)).BeginInit();
            this.pnlLayoutPos.SuspendLayout();
            this.grpChooseScope.SuspendLayout();
            this.grpAdjustment.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpLayer
            // 
            this.grpLayer.Controls.Add(this.dgvTargetWalls);
            resources.ApplyResources(this.grpLayer, "grpLayer");
            this.grpLayer.Name = "grpLayer";
            this.grpLayer.TabStop = false;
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
            this.dgvTargetWalls.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvTargetWalls_SelectionChanged);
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
            // dgvLayout
            // 
            this.dgvLayout.AllowUserToAddRows = false;
            this.dgvLayout.AllowUserToDeleteRows = false;
            this.dgvLayout.AllowUserToResizeColumns = false;
            this.dgvLayout.AllowUserToResizeRows = false;
            this.dgvLayout.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
            this.dgvLayout.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            this.dgvLayout.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.dgvLayout.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvLayout.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmLayerName,
            this.clmWidth});
            resources.ApplyResources(this.dgvLayout, "dgvLayout");
            this.dgvLayout.MultiSelect = false;
            this.dgvLayout.Name = "dgvLayout";
            this.dgvLayout.ReadOnly = true;
            this.dgvLayout.RowHeadersVisible = false;
            this.dgvLayout.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvLayout.ShowCellErrors = false;
            this.dgvLayout.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLayer_CellClick);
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
            // grpTransfer2DRep
            // 
            this.grpTransfer2DRep.Controls.Add(this.dgvLayout);
            this.grpTransfer2DRep.Controls.Add(this.layoutPreview);
            resources.ApplyResources(this.grpTransfer2DRep, "grpTransfer2DRep");
            this.grpTransfer2DRep.Name = "grpTransfer2DRep";
            this.grpTransfer2DRep.TabStop = false;
            // 
            // layoutPreview
            // 
            this.layoutPreview.AllowZoom = false;
            this.layoutPreview.BackColor = System.Drawing.Color.White;
            this.layoutPreview.Cursor = System.Windows.Forms.Cursors.Hand;
            this.layoutPreview.DisablePainting = false;
            this.layoutPreview.HideLineWidth = false;
            this.layoutPreview.IgnoreRotation = false;
            resources.ApplyResources(this.layoutPreview, "layoutPreview");
            this.layoutPreview.Name = "layoutPreview";
            this.layoutPreview.LayerSelected += new System.EventHandler(this.LayerSelected);
            // 
            // pnlLayoutPos
            // 
            this.pnlLayoutPos.Controls.Add(this.optInner);
            this.pnlLayoutPos.Controls.Add(this.optLayer);
            this.pnlLayoutPos.Controls.Add(this.optOuter);
            this.pnlLayoutPos.Controls.Add(this.optAxis);
            resources.ApplyResources(this.pnlLayoutPos, "pnlLayoutPos");
            this.pnlLayoutPos.Name = "pnlLayoutPos";
            // 
            // optInner
            // 
            resources.ApplyResources(this.optInner, "optInner");
            this.optInner.Name = "optInner";
            this.optInner.TabStop = true;
            this.optInner.UseVisualStyleBackColor = true;
            this.optInner.CheckedChanged += new System.EventHandler(this.OptionSelectionChanged);
            // 
            // optLayer
            // 
            resources.ApplyResources(this.optLayer, "optLayer");
            this.optLayer.Name = "optLayer";
            this.optLayer.TabStop = true;
            this.optLayer.UseVisualStyleBackColor = true;
            this.optLayer.CheckedChanged += new System.EventHandler(this.OptionSelectionChanged);
            // 
            // optOuter
            // 
            resources.ApplyResources(this.optOuter, "optOuter");
            this.optOuter.Name = "optOuter";
            this.optOuter.TabStop = true;
            this.optOuter.UseVisualStyleBackColor = true;
            this.optOuter.CheckedChanged += new System.EventHandler(this.OptionSelectionChanged);
            // 
            // optAxis
            // 
            resources.ApplyResources(this.optAxis, "optAxis");
            this.optAxis.Name = "optAxis";
            this.optAxis.TabStop = true;
            this.optAxis.UseVisualStyleBackColor = true;
            this.optAxis.CheckedChanged += new System.EventHandler(this.OptionSelectionChanged);
            // 
            // grpChooseScope
            // 
            this.grpChooseScope.Controls.Add(this.optCurrentStory);
            this.grpChooseScope.Controls.Add(this.optCurrentFoil);
            this.grpChooseScope.Controls.Add(this.optSelectedWalls);
            this.grpChooseScope.Controls.Add(this.optCurrentBuilding);
            this.grpChooseScope.Controls.Add(this.optBuildings);
            this.grpChooseScope.FlatStyle = System.Windows.Forms.FlatStyle.System;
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
            // grpAdjustment
            // 
            this.grpAdjustment.Controls.Add(this.pnlLayoutPos);
            resources.ApplyResources(this.grpAdjustment, "grpAdjustment");
            this.grpAdjustment.Name = "grpAdjustment";
            this.grpAdjustment.TabStop = false;
            // 
            // TransferWallLayoutDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpAdjustment);
            this.Controls.Add(this.grpChooseScope);
            this.Controls.Add(this.grpTransfer2DRep);
            this.Controls.Add(this.grpLayer);
            this.Name = "TransferWallLayoutDialog";
            this.Controls.SetChildIndex(this.grpLayer, 0);
            this.Controls.SetChildIndex(this.grpTransfer2DRep, 0);
            this.Controls.SetChildIndex(this.grpChooseScope, 0);
            this.Controls.SetChildIndex(this.grpAdjustment, 0);
            this.grpLayer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvTargetWalls)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).EndInit();
            this.grpTransfer2DRep.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.layoutPreview)).EndInit();
            this.pnlLayoutPos.ResumeLayout(false);
            this.pnlLayoutPos.PerformLayout();
            this.grpChooseScope.ResumeLayout(false);
            this.grpChooseScope.PerformLayout();
            this.grpAdjustment.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
