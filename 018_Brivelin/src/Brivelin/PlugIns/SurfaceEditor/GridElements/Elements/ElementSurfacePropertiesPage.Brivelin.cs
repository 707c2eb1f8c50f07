/*
 * Builds the page's controls: three group boxes of numeric editors, a material and texture
 * selector, and a tab control holding a 2D front view and a 3D preview. Text, position and size
 * come from the resource file through ApplyResources, keyed by each control's name. Value-change
 * events are routed to handlers of the page. Layout is suspended and BeginInit is called on every
 * ISupportInitialize editor before any property is set, and the matching EndInit and ResumeLayout
 * calls run only after all are set, so each control applies its settings as one batch.
 */
namespace Brivelin.PlugIns.SurfaceEditor.GridElements.Elements
{
    partial class ElementSurfacePropertiesPage
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox grpElementDimensions;
        /// <summary>
        /// No event handler is attached to this check box here.
        /// </summary>
        private System.Windows.Forms.CheckBox chkNoElement;
        /// <summary>
        /// Display only: it is not editable and is limited to the range -100 to 1000000.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numArea;
        private System.Windows.Forms.Label lblArea;
        private System.Windows.Forms.Label lblTranslation;
        private Torvolio.CyGUI.Controls.NumericEditor numOffset;
        /// <summary>
        /// Height and width are display-only fields, both capped at 3.5.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;
        private Torvolio.CyGUI.Controls.NumericEditor numWidth;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.Label lblWidth;
        private System.Windows.Forms.GroupBox grpSubElement;
        private System.Windows.Forms.Label lblElementTexture;
        private Torvolio.CyCore.Graphics3D.TextureTransformSelector fieldTextureTransformSelector;
        /// <summary>
        /// DynamicList is off, and each material change raises handler D.
        /// </summary>
        private Torvolio.CaltaRa.Materials.AECMaterialSelector aecFieldMaterialSelector;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label lblElementBorderUpper;
        /// <summary>
        /// The top, bottom and right field borders raise handler c while their value is changing,
        /// while the left border raises it on ValueChanged and VisibleChanged, as does the texture
        /// selector's TextureTransformed event.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numFieldBorderTop;
        private System.Windows.Forms.Label lblElementBorderLower;
        private Torvolio.CyGUI.Controls.NumericEditor numFieldBorderBottom;
        private System.Windows.Forms.Label lblElementFieldRightBorder;
        private Torvolio.CyGUI.Controls.NumericEditor numFieldBorderRight;
        private System.Windows.Forms.Label lblFieldLeftBorder;
        private Torvolio.CyGUI.Controls.NumericEditor numFieldBorderLeft;
        private System.Windows.Forms.Label lblRowsCount;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label3;
        /// <summary>
        /// Row and column counts are whole numbers from 1 to 3, and both feed OnGridCountChanged.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numRowsCount;
        /// <summary>
        /// Field height and width share OnFieldSizeChanged, which tells them apart by sender.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numFieldHeight;
        private Torvolio.CyGUI.Controls.NumericEditor numFieldWidth;
        private System.Windows.Forms.Label lblNumberColumns;
        private Torvolio.CyGUI.Controls.NumericEditor numColumnsCount;
        private System.Windows.Forms.TabControl tabControlPreview;
        private System.Windows.Forms.TabPage tab2D;
        private System.Windows.Forms.TabPage tab3D;
        private System.Windows.Forms.Label label10;
        /// <summary>
        /// Document and ViewMap start out null, and the page's parameterless constructor attaches a
        /// MouseDown handler to this view.
        /// </summary>
        private Torvolio.CyCore.V2D.FrontViewForm frontViewForm;
        private System.Windows.Forms.GroupBox grpGrid;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// All four grid borders raise handler d while changing, and top and bottom raise it again
        /// on ValueChanged.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numBorderLeft;
        private System.Windows.Forms.Label label2;
        private Torvolio.CyGUI.Controls.NumericEditor numBorderRight;
        private System.Windows.Forms.Label lblRowDistanceLeft;
        private Torvolio.CyGUI.Controls.NumericEditor numBorderTop;
        private System.Windows.Forms.Label lblDistanceRight;
        private Torvolio.CyGUI.Controls.NumericEditor numBorderBottom;
        /// <summary>
        /// This preview starts without a CurrentObject, and OnTab3DClick fills it on demand.
        /// </summary>
        private Torvolio.Preview.TorvolioPreview brivelinPreview;

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Brivelin.PlugIns.SurfaceEditor.GridElements.Elements.ElementSurfacePropertiesPage));
            this.grpElementDimensions = new System.Windows.Forms.GroupBox();
            this.chkNoElement = new System.Windows.Forms.CheckBox();
            this.numArea = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblArea = new System.Windows.Forms.Label();
            this.lblTranslation = new System.Windows.Forms.Label();
            this.numOffset = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.grpSubElement = new System.Windows.Forms.GroupBox();
            this.lblElementTexture = new System.Windows.Forms.Label();
            this.fieldTextureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.aecFieldMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.label5 = new System.Windows.Forms.Label();
            this.lblElementBorderUpper = new System.Windows.Forms.Label();
            this.numFieldBorderTop = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblElementBorderLower = new System.Windows.Forms.Label();
            this.numFieldBorderBottom = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblElementFieldRightBorder = new System.Windows.Forms.Label();
            this.numFieldBorderRight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblFieldLeftBorder = new System.Windows.Forms.Label();
            this.numFieldBorderLeft = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRowsCount = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.numRowsCount = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numFieldHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numFieldWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblNumberColumns = new System.Windows.Forms.Label();
            this.numColumnsCount = new Torvolio.CyGUI.Controls.NumericEditor();
            this.tabControlPreview = new System.Windows.Forms.TabControl();
            this.tab2D = new System.Windows.Forms.TabPage();
            this.frontViewForm = new Torvolio.CyCore.V2D.FrontViewForm();
            this.tab3D = new System.Windows.Forms.TabPage();
            this.brivelinPreview = new Torvolio.Preview.TorvolioPreview();
            this.label10 = new System.Windows.Forms.Label();
            this.grpGrid = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.numBorderLeft = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label2 = new System.Windows.Forms.Label();
            this.numBorderRight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRowDistanceLeft = new System.Windows.Forms.Label();
            this.numBorderTop = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDistanceRight = new System.Windows.Forms.Label();
            this.numBorderBottom = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpElementDimensions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numArea)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOffset)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            this.grpSubElement.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecFieldMaterialSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldBorderTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldBorderBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldBorderRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldBorderLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRowsCount)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numColumnsCount)).BeginInit();
            this.tabControlPreview.SuspendLayout();
            this.tab2D.SuspendLayout();
            this.tab3D.SuspendLayout();
            this.grpGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numBorderLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBorderRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBorderTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBorderBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpElementDimensions
            // 
            this.grpElementDimensions.Controls.Add(this.chkNoElement);
            this.grpElementDimensions.Controls.Add(this.numArea);
            this.grpElementDimensions.Controls.Add(this.lblArea);
            this.grpElementDimensions.Controls.Add(this.lblTranslation);
            this.grpElementDimensions.Controls.Add(this.numOffset);
            this.grpElementDimensions.Controls.Add(this.numHeight);
            this.grpElementDimensions.Controls.Add(this.numWidth);
            this.grpElementDimensions.Controls.Add(this.lblHeight);
            this.grpElementDimensions.Controls.Add(this.lblWidth);
            resources.ApplyResources(this.grpElementDimensions, "grpElementDimensions");
            this.grpElementDimensions.Name = "grpElementDimensions";
            this.grpElementDimensions.TabStop = false;
            // 
            // chkNoElement
            // 
            resources.ApplyResources(this.chkNoElement, "chkNoElement");
            this.chkNoElement.Name = "chkNoElement";
            this.chkNoElement.UseVisualStyleBackColor = true;
            // 
            // numArea
            // 
            this.numArea.BackColor = System.Drawing.Color.Transparent;
            this.numArea.Editable = false;
            resources.ApplyResources(this.numArea, "numArea");
            this.numArea.MaxValue = 1000000D;
            this.numArea.MinValue = -100D;
            this.numArea.Name = "numArea";
            this.numArea.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            // 
            // lblArea
            // 
            resources.ApplyResources(this.lblArea, "lblArea");
            this.lblArea.Name = "lblArea";
            // 
            // lblTranslation
            // 
            resources.ApplyResources(this.lblTranslation, "lblTranslation");
            this.lblTranslation.Name = "lblTranslation";
            // 
            // numOffset
            // 
            this.numOffset.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numOffset, "numOffset");
            this.numOffset.MinValue = -100D;
            this.numOffset.Name = "numOffset";
            this.numOffset.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.Editable = false;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MaxValue = 3.5D;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.Editable = false;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MaxValue = 3.5D;
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // grpSubElement
            // 
            this.grpSubElement.Controls.Add(this.lblElementTexture);
            this.grpSubElement.Controls.Add(this.fieldTextureTransformSelector);
            this.grpSubElement.Controls.Add(this.aecFieldMaterialSelector);
            this.grpSubElement.Controls.Add(this.label5);
            this.grpSubElement.Controls.Add(this.lblElementBorderUpper);
            this.grpSubElement.Controls.Add(this.numFieldBorderTop);
            this.grpSubElement.Controls.Add(this.lblElementBorderLower);
            this.grpSubElement.Controls.Add(this.numFieldBorderBottom);
            this.grpSubElement.Controls.Add(this.lblElementFieldRightBorder);
            this.grpSubElement.Controls.Add(this.numFieldBorderRight);
            this.grpSubElement.Controls.Add(this.lblFieldLeftBorder);
            this.grpSubElement.Controls.Add(this.numFieldBorderLeft);
            resources.ApplyResources(this.grpSubElement, "grpSubElement");
            this.grpSubElement.Name = "grpSubElement";
            this.grpSubElement.TabStop = false;
            // 
            // lblElementTexture
            // 
            resources.ApplyResources(this.lblElementTexture, "lblElementTexture");
            this.lblElementTexture.Name = "lblElementTexture";
            // 
            // fieldTextureTransformSelector
            // 
            resources.ApplyResources(this.fieldTextureTransformSelector, "fieldTextureTransformSelector");
            this.fieldTextureTransformSelector.Name = "fieldTextureTransformSelector";
            this.fieldTextureTransformSelector.TextureTransform = null;
            this.fieldTextureTransformSelector.TextureTransformed += new System.EventHandler(this.c);
            // 
            // aecFieldMaterialSelector
            // 
            this.aecFieldMaterialSelector.DynamicList = false;
            resources.ApplyResources(this.aecFieldMaterialSelector, "aecFieldMaterialSelector");
            this.aecFieldMaterialSelector.Name = "aecFieldMaterialSelector";
            this.aecFieldMaterialSelector.MaterialChanged += new System.EventHandler(this.D);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // lblelementBorderUpper
            // 
            resources.ApplyResources(this.lblElementBorderUpper, "lblelementBorderUpper");
            this.lblElementBorderUpper.Name = "lblelementBorderUpper";
            // 
            // numFieldBorderTop
            // 
            this.numFieldBorderTop.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFieldBorderTop, "numFieldBorderTop");
            this.numFieldBorderTop.Name = "numFieldBorderTop";
            this.numFieldBorderTop.Value = 0D;
            this.numFieldBorderTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numFieldBorderTop.ValueChanging += new System.EventHandler(this.c);
            // 
            // lblElementBorderLower
            // 
            resources.ApplyResources(this.lblElementBorderLower, "lblElementBorderLower");
            this.lblElementBorderLower.Name = "lblElementBorderLower";
            // 
            // numFieldBorderBottom
            // 
            this.numFieldBorderBottom.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFieldBorderBottom, "numFieldBorderBottom");
            this.numFieldBorderBottom.Name = "numFieldBorderBottom";
            this.numFieldBorderBottom.Value = 0D;
            this.numFieldBorderBottom.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numFieldBorderBottom.ValueChanging += new System.EventHandler(this.c);
            // 
            // lblElementFieldRightBordre
            // 
            resources.ApplyResources(this.lblElementFieldRightBorder, "lblElementFieldRightBordre");
            this.lblElementFieldRightBorder.Name = "lblElementFieldRightBordre";
            // 
            // numFieldBorderRight
            // 
            this.numFieldBorderRight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFieldBorderRight, "numFieldBorderRight");
            this.numFieldBorderRight.Name = "numFieldBorderRight";
            this.numFieldBorderRight.Value = 0D;
            this.numFieldBorderRight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numFieldBorderRight.ValueChanging += new System.EventHandler(this.c);
            // 
            // lblFieldleftBorder
            // 
            resources.ApplyResources(this.lblFieldLeftBorder, "lblFieldleftBorder");
            this.lblFieldLeftBorder.Name = "lblFieldleftBorder";
            // 
            // numFieldBorderLeft
            // 
            this.numFieldBorderLeft.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFieldBorderLeft, "numFieldBorderLeft");
            this.numFieldBorderLeft.Name = "numFieldBorderLeft";
            this.numFieldBorderLeft.Value = 0D;
            this.numFieldBorderLeft.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numFieldBorderLeft.ValueChanged += new System.EventHandler(this.c);
            this.numFieldBorderLeft.VisibleChanged += new System.EventHandler(this.c);
            // 
            // lblRowsCount
            // 
            resources.ApplyResources(this.lblRowsCount, "lblRowsCount");
            this.lblRowsCount.Name = "lblRowsCount";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // numRowsCount
            // 
            this.numRowsCount.BackColor = System.Drawing.Color.Transparent;
            this.numRowsCount.DecimalPlaces = 0;
            resources.ApplyResources(this.numRowsCount, "numRowsCount");
            this.numRowsCount.MaxValue = 3D;
            this.numRowsCount.MinValue = 1D;
            this.numRowsCount.Name = "numRowsCount";
            this.numRowsCount.ValueChanged += new System.EventHandler(this.OnGridCountChanged);
            // 
            // numFieldHeight
            // 
            this.numFieldHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFieldHeight, "numFieldHeight");
            this.numFieldHeight.MaxValue = 3.5D;
            this.numFieldHeight.Name = "numFieldHeight";
            this.numFieldHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numFieldHeight.ValueChanged += new System.EventHandler(this.OnFieldSizeChanged);
            // 
            // numFieldWidth
            // 
            this.numFieldWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFieldWidth, "numFieldWidth");
            this.numFieldWidth.MaxValue = 3.5D;
            this.numFieldWidth.Name = "numFieldWidth";
            this.numFieldWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numFieldWidth.ValueChanged += new System.EventHandler(this.OnFieldSizeChanged);
            // 
            // lblNumberColumns
            // 
            resources.ApplyResources(this.lblNumberColumns, "lblNumberColumns");
            this.lblNumberColumns.Name = "lblNumberColumns";
            // 
            // numColumnsCount
            // 
            this.numColumnsCount.BackColor = System.Drawing.Color.Transparent;
            this.numColumnsCount.DecimalPlaces = 0;
            resources.ApplyResources(this.numColumnsCount, "numColumnsCount");
            this.numColumnsCount.MaxValue = 3D;
            this.numColumnsCount.MinValue = 1D;
            this.numColumnsCount.Name = "numColumnsCount";
            this.numColumnsCount.ValueChanged += new System.EventHandler(this.OnGridCountChanged);
            // 
            // tabControlPreview
            // 
            this.tabControlPreview.Controls.Add(this.tab2D);
            this.tabControlPreview.Controls.Add(this.tab3D);
            resources.ApplyResources(this.tabControlPreview, "tabControlPreview");
            this.tabControlPreview.Name = "tabControlPreview";
            this.tabControlPreview.SelectedIndex = 0;
            // 
            // tab2D
            // 
            this.tab2D.Controls.Add(this.frontViewForm);
            resources.ApplyResources(this.tab2D, "tab2D");
            this.tab2D.Name = "tab2D";
            this.tab2D.UseVisualStyleBackColor = true;
            // 
            // frontViewForm
            // 
            this.frontViewForm.ActiveFoil = null;
            this.frontViewForm.BackColor = System.Drawing.Color.White;
            resources.ApplyResources(this.frontViewForm, "frontViewForm");
            this.frontViewForm.Document = null;
            this.frontViewForm.Name = "frontViewForm";
            this.frontViewForm.ViewMap = null;
            this.frontViewForm.ViewName = "FrontView2DControl";
            // 
            // tab3D
            // 
            this.tab3D.Controls.Add(this.brivelinPreview);
            resources.ApplyResources(this.tab3D, "tab3D");
            this.tab3D.Name = "tab3D";
            this.tab3D.UseVisualStyleBackColor = true;
            this.tab3D.Click += new System.EventHandler(this.OnTab3DClick);
            // 
            // brivelinPreview
            // 
            this.brivelinPreview.AllowBrivelinTransfer = false;
            this.brivelinPreview.AllowDrop = true;
            this.brivelinPreview.BackgroundBottomColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(127)))));
            this.brivelinPreview.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.brivelinPreview.BackgroundHighColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))));
            this.brivelinPreview.BackgroundLowColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))), ((int)(((byte)(0)))));
            this.brivelinPreview.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.BLACK;
            this.brivelinPreview.BackgroundTopColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))));
            this.brivelinPreview.BackpicURL = "";
            this.brivelinPreview.CurrentObject = null;
            this.brivelinPreview.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Phong;
            resources.ApplyResources(this.brivelinPreview, "brivelinPreview");
            this.brivelinPreview.DrawSnapGhost = true;
            this.brivelinPreview.FixedLineColor = System.Drawing.Color.Black;
            this.brivelinPreview.FixedLines = false;
            this.brivelinPreview.InternalLightsOn = true;
            this.brivelinPreview.MaterialBasePath = "";
            this.brivelinPreview.MeasurementFactor = 1D;
            this.brivelinPreview.MeasurementLabel = "m";
            this.brivelinPreview.MeasurementsVisible = true;
            this.brivelinPreview.MenuEnabled = true;
            this.brivelinPreview.Name = "brivelinPreview";
            this.brivelinPreview.ObjectBasePath = "";
            this.brivelinPreview.ObjectsLightsOn = false;
            this.brivelinPreview.ObjectURL = "";
            this.brivelinPreview.Ortho = false;
            this.brivelinPreview.PhiPsiLocked = false;
            this.brivelinPreview.PickRadius = 7.5D;
            this.brivelinPreview.RayAntialias = Torvolio.Preview.AntialiasMode.Good;
            this.brivelinPreview.ShowFaceNormals = false;
            this.brivelinPreview.ShowVertexNormals = false;
            this.brivelinPreview.SnapEditing = false;
            this.brivelinPreview.SnapEnabled = true;
            this.brivelinPreview.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.brivelinPreview.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
            this.brivelinPreview.SnapPointRadius = 16;
            this.brivelinPreview.SnapPointsVisible = false;
            this.brivelinPreview.SnapPointTransparency = 0.25D;
            this.brivelinPreview.SnapRadius = 0.3D;
            this.brivelinPreview.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.SNAP_FOCUSSED_ONLY;
            this.brivelinPreview.TextureBasePath = "";
            this.brivelinPreview.UIEnabled = true;
            this.brivelinPreview.ViewLocked = false;
            this.brivelinPreview.Zoom = 100D;
            // 
            // label10
            // 
            resources.ApplyResources(this.label10, "label10");
            this.label10.ForeColor = System.Drawing.Color.DarkGreen;
            this.label10.Name = "label10";
            // 
            // grpGrid
            // 
            this.grpGrid.Controls.Add(this.label1);
            this.grpGrid.Controls.Add(this.numBorderLeft);
            this.grpGrid.Controls.Add(this.label2);
            this.grpGrid.Controls.Add(this.numBorderRight);
            this.grpGrid.Controls.Add(this.lblRowDistanceLeft);
            this.grpGrid.Controls.Add(this.numBorderTop);
            this.grpGrid.Controls.Add(this.label4);
            this.grpGrid.Controls.Add(this.lblDistanceRight);
            this.grpGrid.Controls.Add(this.numFieldWidth);
            this.grpGrid.Controls.Add(this.numBorderBottom);
            this.grpGrid.Controls.Add(this.numFieldHeight);
            this.grpGrid.Controls.Add(this.label3);
            this.grpGrid.Controls.Add(this.lblNumberColumns);
            this.grpGrid.Controls.Add(this.numColumnsCount);
            this.grpGrid.Controls.Add(this.numRowsCount);
            this.grpGrid.Controls.Add(this.lblRowsCount);
            resources.ApplyResources(this.grpGrid, "grpGrid");
            this.grpGrid.Name = "grpGrid";
            this.grpGrid.TabStop = false;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // numBorderLeft
            // 
            this.numBorderLeft.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numBorderLeft, "numBorderLeft");
            this.numBorderLeft.Name = "numBorderLeft";
            this.numBorderLeft.Value = 0D;
            this.numBorderLeft.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numBorderLeft.ValueChanging += new System.EventHandler(this.d);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // numBorderRight
            // 
            this.numBorderRight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numBorderRight, "numBorderRight");
            this.numBorderRight.Name = "numBorderRight";
            this.numBorderRight.Value = 0D;
            this.numBorderRight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numBorderRight.ValueChanging += new System.EventHandler(this.d);
            // 
            // lblRowdistanceLeft
            // 
            resources.ApplyResources(this.lblRowDistanceLeft, "lblRowdistanceLeft");
            this.lblRowDistanceLeft.Name = "lblRowdistanceLeft";
            // 
            // numBorderTop
            // 
            this.numBorderTop.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numBorderTop, "numBorderTop");
            this.numBorderTop.Name = "numBorderTop";
            this.numBorderTop.Value = 0D;
            this.numBorderTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numBorderTop.ValueChanging += new System.EventHandler(this.d);
            this.numBorderTop.ValueChanged += new System.EventHandler(this.d);
            // 
            // lblDistanceRight
            // 
            resources.ApplyResources(this.lblDistanceRight, "lblDistanceRight");
            this.lblDistanceRight.Name = "lblDistanceRight";
            // 
            // numBorderBottom
            // 
            this.numBorderBottom.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numBorderBottom, "numBorderBottom");
            this.numBorderBottom.Name = "numBorderBottom";
            this.numBorderBottom.Value = 0D;
            this.numBorderBottom.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Locked;
            this.numBorderBottom.ValueChanging += new System.EventHandler(this.d);
            this.numBorderBottom.ValueChanged += new System.EventHandler(this.d);
            // 
            // ElementSurfacePropertiesPage
            // 
            this.Controls.Add(this.grpGrid);
            this.Controls.Add(this.label10);
            this.Controls.Add(this.tabControlPreview);
            this.Controls.Add(this.grpSubElement);
            this.Controls.Add(this.grpElementDimensions);
            this.Name = "ElementSurfacePropertiesPage";
            resources.ApplyResources(this, "$this");
            this.grpElementDimensions.ResumeLayout(false);
            this.grpElementDimensions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numArea)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOffset)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            this.grpSubElement.ResumeLayout(false);
            this.grpSubElement.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecFieldMaterialSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldBorderTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldBorderBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldBorderRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldBorderLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRowsCount)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFieldWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numColumnsCount)).EndInit();
            this.tabControlPreview.ResumeLayout(false);
            this.tab2D.ResumeLayout(false);
            this.tab3D.ResumeLayout(false);
            this.grpGrid.ResumeLayout(false);
            this.grpGrid.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numBorderLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBorderRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBorderTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBorderBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
