/*
 * Edits the top-view representation settings of a door, held as a DoorRepresentationProperties
 * object in base.Data. OnInitDialogPage fills the predefined-presentation list, hands the data's
 * line and fill property objects to the four preview controls, notes MeasureInUse and builds the
 * measure control. UpdateDialogData copies the remaining control values into the data when its
 * flag is true, or back into the controls when it is false, and then refreshes which controls are
 * enabled. Every editable control reports its changes through the base OnNonVisualParamChanged
 * handler. When the page finishes, MeasureInUse on the data can be reset from the value noted at
 * init.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    using Torvolio.CaltaRa.Elements.Openings;
    using Torvolio.CyCore.Graphics2D;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyGUI.Drawing;
    using Infragistics.Win;
    using Infragistics.Win.UltraWinEditors;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Resources;
    using System.Windows.Forms;

    public class DoorRepTopViewPage : CyUserDialogPage
    {
        /// <summary>
        /// MeasureInUse as read from the data in OnInitDialogPage; the finish handler compares
        /// against it later.
        /// </summary>
        private bool measureInUse;
        private UltraOptionSet optRepresentationType;
        private LinePropertiesPreview prvOuterEdgeLineProps;
        private LinePropertiesPreview prvInnerEdgeLineProps;
        private Label lblInnerEdgeLineProps;
        private Label lblOuterEdgeLineProps;
        private FillPropertiesPreview prvTopViewFillProps;
        private Label lblTopViewFillProps;
        private LinePropertiesPreview prvTopViewLineProps;
        private Label lblTopViewLineProps;
        private Label lblRepresentationType;
        private TabControl tabControl;
        private TabPage tabPageDefault;
        private Label lblLineDistance;
        private NumericEditor numLineDistance;
        private TabPage tabPageSymbol;
        private GroupBox grpOffset;
        private Label lblOffsetY;
        private Label lblOffsetX;
        private NumericEditor numOffsetY;
        private NumericEditor numOffsetX;
        private GroupBox grpScaling;
        private Label lblScaleDepth;
        private UltraOptionSet optScaleDepth;
        private Label lblScaleWidth;
        private UltraOptionSet optScaleWidth;
        private NumericEditor numScaleDepth;
        private NumericEditor numScaleWidth;
        private UltraOptionSet optDefaultRepresentation;
        private UltraCheckEditor chkDoubleLineDoor;
        private TabPage tabPageSideParts;
        private CheckBox chkSidePartUseRabbetDepth;
        private Label lblSidePartLineDistance;
        private UltraOptionSet optSidePartRepresentation;
        private NumericEditor numSidePartJambWidth;
        private NumericEditor numSidePartLineDistance;
        private Label lblSidePartJambWidth;
        private CheckBox chkShowSideParts;
        private Label lblPredefinedPresentation;
        private ComboBox cboPredefinedPresentation;
        private OpeningMeasurePropertiesControl openingMeasurePropertiesControl1;
        private IContainer components;

        public DoorRepTopViewPage() : this(false)
        {
        }

        /// <summary>
        /// With preInitialize true, no controls are built yet; only the page size and caption are
        /// read from the resources. PostInitialize builds the controls later. With false, the
        /// controls are built right away.
        /// </summary>
        public DoorRepTopViewPage(bool preInitialize)
        {
            if (preInitialize)
            {
                base.preInitialized = true;
                ResourceManager resources = new ResourceManager(typeof(DoorRepTopViewPage));
                base.preInitSize = (Size) resources.GetObject("$this.Size");
                base.preInitText = resources.GetString("$this.Text");
            }
            else
            {
                this.InitializePage();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Preview controls raise PropertiesChanged with their own delegate type, so this adapter
        /// passes those events on to the same base handler the other controls use.
        /// </summary>
        private void OnPreviewPropertiesChanged(object sender, PropertiesPreviewEventArgs e)
        {
            base.OnNonVisualParamChanged(sender, e);
        }

        /// <summary>
        /// Finishes the construction that the preInitialize constructor put off, after the base
        /// part of post-initialization has run.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            this.InitializePage();
        }

        /// <summary>
        /// The handlers can only be attached after InitializeComponent has created the controls.
        /// The preview controls and the finish event are wired inside InitializeComponent itself.
        /// </summary>
        private void InitializePage()
        {
            this.InitializeComponent();
            this.optRepresentationType.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.optDefaultRepresentation.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.chkDoubleLineDoor.CheckedChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.numLineDistance.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.cboPredefinedPresentation.SelectedIndexChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.optScaleDepth.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.optScaleWidth.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.numScaleDepth.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.numScaleWidth.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.numOffsetX.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.numOffsetY.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.chkShowSideParts.CheckedChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.optSidePartRepresentation.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.numSidePartLineDistance.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.numSidePartJambWidth.ValueChanged += new EventHandler(base.OnNonVisualParamChanged);
            this.chkSidePartUseRabbetDepth.CheckedChanged += new EventHandler(base.OnNonVisualParamChanged);
        }

        /// <summary>
        /// CheckedIndex 0 of the default representation disables the double-line option and the
        /// predefined list. The line distance also needs the double-line box to be both checked and
        /// enabled. Example: at index 1 with the box checked, the distance is enabled; at index 0
        /// it is disabled even if the box is checked. The side-part editors follow the
        /// show-side-parts box. Null data leaves every state unchanged.
        /// </summary>
        private void UpdateControlStates(DoorRepresentationProperties data)
        {
            if (data != null)
            {
                this.chkDoubleLineDoor.Enabled = this.optDefaultRepresentation.CheckedIndex != 0;
                this.lblLineDistance.Enabled = this.chkDoubleLineDoor.Checked && this.chkDoubleLineDoor.Enabled;
                this.numLineDistance.Enabled = this.chkDoubleLineDoor.Checked && this.chkDoubleLineDoor.Enabled;
                this.lblPredefinedPresentation.Enabled = this.optDefaultRepresentation.CheckedIndex != 0;
                this.cboPredefinedPresentation.Enabled = this.optDefaultRepresentation.CheckedIndex != 0;
                this.optSidePartRepresentation.Enabled = this.chkShowSideParts.Checked;
                this.numSidePartLineDistance.Enabled = this.chkShowSideParts.Checked;
                this.numSidePartJambWidth.Enabled = this.chkShowSideParts.Checked;
                this.chkSidePartUseRabbetDepth.Enabled = this.chkShowSideParts.Checked;
            }
        }

        /// <summary>
        /// Builds the layout, and most texts and positions come from the resources. The option-set
        /// items carry DataValue 0, 1 and 2, or 0 to 3 for the side-part set, and UpdateDialogData
        /// casts these straight to enum values. Offsets are limited to -10..10, and the other
        /// numeric editors have a maximum of 1.0. Each BeginInit or SuspendLayout is paired with a
        /// later EndInit or ResumeLayout.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(DoorRepTopViewPage));
            ValueListItem item = new ValueListItem();
            ValueListItem item2 = new ValueListItem();
            ValueListItem item3 = new ValueListItem();
            ValueListItem item4 = new ValueListItem();
            ValueListItem item5 = new ValueListItem();
            ValueListItem item6 = new ValueListItem();
            ValueListItem item7 = new ValueListItem();
            ValueListItem item8 = new ValueListItem();
            ValueListItem item9 = new ValueListItem();
            ValueListItem item10 = new ValueListItem();
            ValueListItem item11 = new ValueListItem();
            ValueListItem item12 = new ValueListItem();
            ValueListItem item13 = new ValueListItem();
            ValueListItem item14 = new ValueListItem();
            ValueListItem item15 = new ValueListItem();
            ValueListItem item16 = new ValueListItem();
            this.prvOuterEdgeLineProps = new LinePropertiesPreview();
            this.prvInnerEdgeLineProps = new LinePropertiesPreview();
            this.lblInnerEdgeLineProps = new Label();
            this.optRepresentationType = new UltraOptionSet();
            this.lblOuterEdgeLineProps = new Label();
            this.prvTopViewFillProps = new FillPropertiesPreview();
            this.lblTopViewFillProps = new Label();
            this.prvTopViewLineProps = new LinePropertiesPreview();
            this.lblTopViewLineProps = new Label();
            this.lblRepresentationType = new Label();
            this.tabControl = new TabControl();
            this.tabPageDefault = new TabPage();
            this.lblPredefinedPresentation = new Label();
            this.cboPredefinedPresentation = new ComboBox();
            this.chkDoubleLineDoor = new UltraCheckEditor();
            this.optDefaultRepresentation = new UltraOptionSet();
            this.lblLineDistance = new Label();
            this.numLineDistance = new NumericEditor();
            this.tabPageSymbol = new TabPage();
            this.grpOffset = new GroupBox();
            this.lblOffsetY = new Label();
            this.lblOffsetX = new Label();
            this.numOffsetY = new NumericEditor();
            this.numOffsetX = new NumericEditor();
            this.grpScaling = new GroupBox();
            this.lblScaleDepth = new Label();
            this.optScaleDepth = new UltraOptionSet();
            this.lblScaleWidth = new Label();
            this.optScaleWidth = new UltraOptionSet();
            this.numScaleDepth = new NumericEditor();
            this.numScaleWidth = new NumericEditor();
            this.tabPageSideParts = new TabPage();
            this.chkShowSideParts = new CheckBox();
            this.chkSidePartUseRabbetDepth = new CheckBox();
            this.lblSidePartLineDistance = new Label();
            this.optSidePartRepresentation = new UltraOptionSet();
            this.numSidePartJambWidth = new NumericEditor();
            this.numSidePartLineDistance = new NumericEditor();
            this.lblSidePartJambWidth = new Label();
            this.openingMeasurePropertiesControl1 = new OpeningMeasurePropertiesControl();
            ((ISupportInitialize) this.optRepresentationType).BeginInit();
            this.tabControl.SuspendLayout();
            this.tabPageDefault.SuspendLayout();
            ((ISupportInitialize) this.chkDoubleLineDoor).BeginInit();
            ((ISupportInitialize) this.optDefaultRepresentation).BeginInit();
            ((ISupportInitialize) this.numLineDistance).BeginInit();
            this.tabPageSymbol.SuspendLayout();
            this.grpOffset.SuspendLayout();
            ((ISupportInitialize) this.numOffsetY).BeginInit();
            ((ISupportInitialize) this.numOffsetX).BeginInit();
            this.grpScaling.SuspendLayout();
            ((ISupportInitialize) this.optScaleDepth).BeginInit();
            ((ISupportInitialize) this.optScaleWidth).BeginInit();
            ((ISupportInitialize) this.numScaleDepth).BeginInit();
            ((ISupportInitialize) this.numScaleWidth).BeginInit();
            this.tabPageSideParts.SuspendLayout();
            ((ISupportInitialize) this.optSidePartRepresentation).BeginInit();
            ((ISupportInitialize) this.numSidePartJambWidth).BeginInit();
            ((ISupportInitialize) this.numSidePartLineDistance).BeginInit();
            ((ISupportInitialize) this).BeginInit();
            base.SuspendLayout();
            this.prvOuterEdgeLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvOuterEdgeLineProps, "prvOuterEdgeLineProps");
            this.prvOuterEdgeLineProps.Name = "prvOuterEdgeLineProps";
            this.prvOuterEdgeLineProps.PropertiesChanged += new PropertiesChangedEventHandler(this.OnPreviewPropertiesChanged);
            this.prvInnerEdgeLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvInnerEdgeLineProps, "prvInnerEdgeLineProps");
            this.prvInnerEdgeLineProps.Name = "prvInnerEdgeLineProps";
            this.prvInnerEdgeLineProps.PropertiesChanged += new PropertiesChangedEventHandler(this.OnPreviewPropertiesChanged);
            resources.ApplyResources(this.lblInnerEdgeLineProps, "lblInnerEdgeLineProps");
            this.lblInnerEdgeLineProps.Name = "lblInnerEdgeLineProps";
            this.optRepresentationType.BackColor = Color.Transparent;
            this.optRepresentationType.BackColorInternal = Color.Transparent;
            this.optRepresentationType.BorderStyle = UIElementBorderStyle.Solid;
            item.DataValue = 0;
            resources.ApplyResources(item, "valueListItem1");
            item.ForceApplyResources = "";
            item2.DataValue = 1;
            resources.ApplyResources(item2, "valueListItem2");
            item2.ForceApplyResources = "";
            item3.DataValue = 2;
            resources.ApplyResources(item3, "valueListItem3");
            item3.ForceApplyResources = "";
            this.optRepresentationType.Items.AddRange(new ValueListItem[] { item, item2, item3 });
            this.optRepresentationType.ItemSpacingHorizontal = 2;
            this.optRepresentationType.ItemSpacingVertical = 2;
            resources.ApplyResources(this.optRepresentationType, "optRepresentationType");
            this.optRepresentationType.Name = "optRepresentationType";
            this.optRepresentationType.TextIndentation = 2;
            resources.ApplyResources(this.lblOuterEdgeLineProps, "lblOuterEdgeLineProps");
            this.lblOuterEdgeLineProps.Name = "lblOuterEdgeLineProps";
            this.prvTopViewFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvTopViewFillProps.FillProperties = null;
            resources.ApplyResources(this.prvTopViewFillProps, "prvTopViewFillProps");
            this.prvTopViewFillProps.Name = "prvTopViewFillProps";
            this.prvTopViewFillProps.PropertiesChanged += new PropertiesChangedEventHandler(this.OnPreviewPropertiesChanged);
            resources.ApplyResources(this.lblTopViewFillProps, "lblTopViewFillProps");
            this.lblTopViewFillProps.Name = "lblTopViewFillProps";
            this.prvTopViewLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvTopViewLineProps, "prvTopViewLineProps");
            this.prvTopViewLineProps.Name = "prvTopViewLineProps";
            this.prvTopViewLineProps.PropertiesChanged += new PropertiesChangedEventHandler(this.OnPreviewPropertiesChanged);
            resources.ApplyResources(this.lblTopViewLineProps, "lblTopViewLineProps");
            this.lblTopViewLineProps.Name = "lblTopViewLineProps";
            resources.ApplyResources(this.lblRepresentationType, "lblRepresentationType");
            this.lblRepresentationType.Name = "lblRepresentationType";
            this.tabControl.Controls.Add(this.tabPageDefault);
            this.tabControl.Controls.Add(this.tabPageSymbol);
            this.tabControl.Controls.Add(this.tabPageSideParts);
            resources.ApplyResources(this.tabControl, "tabControl");
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabPageDefault.BackColor = Color.Transparent;
            this.tabPageDefault.Controls.Add(this.lblPredefinedPresentation);
            this.tabPageDefault.Controls.Add(this.cboPredefinedPresentation);
            this.tabPageDefault.Controls.Add(this.chkDoubleLineDoor);
            this.tabPageDefault.Controls.Add(this.optDefaultRepresentation);
            this.tabPageDefault.Controls.Add(this.lblLineDistance);
            this.tabPageDefault.Controls.Add(this.numLineDistance);
            resources.ApplyResources(this.tabPageDefault, "tabPageDefault");
            this.tabPageDefault.Name = "tabPageDefault";
            this.tabPageDefault.UseVisualStyleBackColor = true;
            resources.ApplyResources(this.lblPredefinedPresentation, "lblPredefinedPresentation");
            this.lblPredefinedPresentation.Name = "lblPredefinedPresentation";
            this.cboPredefinedPresentation.DropDownStyle = ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboPredefinedPresentation, "cboPredefinedPresentation");
            this.cboPredefinedPresentation.Name = "cboPredefinedPresentation";
            resources.ApplyResources(this.chkDoubleLineDoor, "chkDoubleLineDoor");
            this.chkDoubleLineDoor.Name = "chkDoubleLineDoor";
            this.optDefaultRepresentation.BackColor = Color.Transparent;
            this.optDefaultRepresentation.BackColorInternal = Color.Transparent;
            this.optDefaultRepresentation.BorderStyle = UIElementBorderStyle.Solid;
            item4.DataValue = 0;
            resources.ApplyResources(item4, "valueListItem4");
            item4.ForceApplyResources = "";
            item5.DataValue = 1;
            resources.ApplyResources(item5, "valueListItem5");
            item5.ForceApplyResources = "";
            item6.DataValue = 2;
            resources.ApplyResources(item6, "valueListItem6");
            item6.ForceApplyResources = "";
            this.optDefaultRepresentation.Items.AddRange(new ValueListItem[] { item4, item5, item6 });
            this.optDefaultRepresentation.ItemSpacingHorizontal = 2;
            this.optDefaultRepresentation.ItemSpacingVertical = 2;
            resources.ApplyResources(this.optDefaultRepresentation, "optDefaultRepresentation");
            this.optDefaultRepresentation.Name = "optDefaultRepresentation";
            this.optDefaultRepresentation.TextIndentation = 2;
            resources.ApplyResources(this.lblLineDistance, "lblLineDistance");
            this.lblLineDistance.Name = "lblLineDistance";
            this.numLineDistance.BackColor = Color.Transparent;
            this.numLineDistance.LabelWidth = 0x18;
            resources.ApplyResources(this.numLineDistance, "numLineDistance");
            this.numLineDistance.MaxValue = 1.0;
            this.numLineDistance.Name = "numLineDistance";
            this.numLineDistance.ValueType = NumericValueType.Length;
            this.tabPageSymbol.BackColor = Color.Transparent;
            this.tabPageSymbol.Controls.Add(this.grpOffset);
            this.tabPageSymbol.Controls.Add(this.grpScaling);
            resources.ApplyResources(this.tabPageSymbol, "tabPageSymbol");
            this.tabPageSymbol.Name = "tabPageSymbol";
            this.tabPageSymbol.UseVisualStyleBackColor = true;
            this.grpOffset.Controls.Add(this.lblOffsetY);
            this.grpOffset.Controls.Add(this.lblOffsetX);
            this.grpOffset.Controls.Add(this.numOffsetY);
            this.grpOffset.Controls.Add(this.numOffsetX);
            resources.ApplyResources(this.grpOffset, "grpOffset");
            this.grpOffset.Name = "grpOffset";
            this.grpOffset.TabStop = false;
            resources.ApplyResources(this.lblOffsetY, "lblOffsetY");
            this.lblOffsetY.Name = "lblOffsetY";
            resources.ApplyResources(this.lblOffsetX, "lblOffsetX");
            this.lblOffsetX.Name = "lblOffsetX";
            this.numOffsetY.BackColor = Color.Transparent;
            this.numOffsetY.LabelWidth = 0x18;
            resources.ApplyResources(this.numOffsetY, "numOffsetY");
            this.numOffsetY.MaxValue = 10.0;
            this.numOffsetY.MinValue = -10.0;
            this.numOffsetY.Name = "numOffsetY";
            this.numOffsetY.ValueType = NumericValueType.Length;
            this.numOffsetX.BackColor = Color.Transparent;
            this.numOffsetX.LabelWidth = 0x18;
            resources.ApplyResources(this.numOffsetX, "numOffsetX");
            this.numOffsetX.MaxValue = 10.0;
            this.numOffsetX.MinValue = -10.0;
            this.numOffsetX.Name = "numOffsetX";
            this.numOffsetX.ValueType = NumericValueType.Length;
            this.grpScaling.Controls.Add(this.lblScaleDepth);
            this.grpScaling.Controls.Add(this.optScaleDepth);
            this.grpScaling.Controls.Add(this.lblScaleWidth);
            this.grpScaling.Controls.Add(this.optScaleWidth);
            this.grpScaling.Controls.Add(this.numScaleDepth);
            this.grpScaling.Controls.Add(this.numScaleWidth);
            resources.ApplyResources(this.grpScaling, "grpScaling");
            this.grpScaling.Name = "grpScaling";
            this.grpScaling.TabStop = false;
            resources.ApplyResources(this.lblScaleDepth, "lblScaleDepth");
            this.lblScaleDepth.Name = "lblScaleDepth";
            this.optScaleDepth.BackColor = Color.Transparent;
            this.optScaleDepth.BackColorInternal = Color.Transparent;
            this.optScaleDepth.BorderStyle = UIElementBorderStyle.Solid;
            item7.DataValue = 0;
            resources.ApplyResources(item7, "valueListItem7");
            item7.ForceApplyResources = "";
            item8.DataValue = 1;
            resources.ApplyResources(item8, "valueListItem8");
            item8.ForceApplyResources = "";
            item9.DataValue = 2;
            resources.ApplyResources(item9, "valueListItem9");
            item9.ForceApplyResources = "";
            this.optScaleDepth.Items.AddRange(new ValueListItem[] { item7, item8, item9 });
            this.optScaleDepth.ItemSpacingVertical = 2;
            resources.ApplyResources(this.optScaleDepth, "optScaleDepth");
            this.optScaleDepth.Name = "optScaleDepth";
            this.optScaleDepth.TextIndentation = 2;
            resources.ApplyResources(this.lblScaleWidth, "lblScaleWidth");
            this.lblScaleWidth.Name = "lblScaleWidth";
            this.optScaleWidth.BackColor = Color.Transparent;
            this.optScaleWidth.BackColorInternal = Color.Transparent;
            this.optScaleWidth.BorderStyle = UIElementBorderStyle.Solid;
            item10.DataValue = 0;
            resources.ApplyResources(item10, "valueListItem10");
            item10.ForceApplyResources = "";
            item11.DataValue = 1;
            resources.ApplyResources(item11, "valueListItem11");
            item11.ForceApplyResources = "";
            item12.DataValue = 2;
            resources.ApplyResources(item12, "valueListItem12");
            item12.ForceApplyResources = "";
            this.optScaleWidth.Items.AddRange(new ValueListItem[] { item10, item11, item12 });
            this.optScaleWidth.ItemSpacingVertical = 2;
            resources.ApplyResources(this.optScaleWidth, "optScaleWidth");
            this.optScaleWidth.Name = "optScaleWidth";
            this.optScaleWidth.TextIndentation = 2;
            this.numScaleDepth.BackColor = Color.Transparent;
            this.numScaleDepth.LabelWidth = 0x18;
            resources.ApplyResources(this.numScaleDepth, "numScaleDepth");
            this.numScaleDepth.MaxValue = 1.0;
            this.numScaleDepth.Name = "numScaleDepth";
            this.numScaleDepth.ValueType = NumericValueType.Length;
            this.numScaleWidth.BackColor = Color.Transparent;
            this.numScaleWidth.LabelWidth = 0x18;
            resources.ApplyResources(this.numScaleWidth, "numScaleWidth");
            this.numScaleWidth.MaxValue = 1.0;
            this.numScaleWidth.Name = "numScaleWidth";
            this.numScaleWidth.ValueType = NumericValueType.Length;
            this.tabPageSideParts.BackColor = Color.Transparent;
            this.tabPageSideParts.Controls.Add(this.chkShowSideParts);
            this.tabPageSideParts.Controls.Add(this.chkSidePartUseRabbetDepth);
            this.tabPageSideParts.Controls.Add(this.lblSidePartLineDistance);
            this.tabPageSideParts.Controls.Add(this.optSidePartRepresentation);
            this.tabPageSideParts.Controls.Add(this.numSidePartJambWidth);
            this.tabPageSideParts.Controls.Add(this.numSidePartLineDistance);
            this.tabPageSideParts.Controls.Add(this.lblSidePartJambWidth);
            resources.ApplyResources(this.tabPageSideParts, "tabPageSideParts");
            this.tabPageSideParts.Name = "tabPageSideParts";
            this.tabPageSideParts.UseVisualStyleBackColor = true;
            resources.ApplyResources(this.chkShowSideParts, "chkShowSideParts");
            this.chkShowSideParts.Name = "chkShowSideParts";
            this.chkShowSideParts.UseVisualStyleBackColor = true;
            resources.ApplyResources(this.chkSidePartUseRabbetDepth, "chkSidePartUseRabbetDepth");
            this.chkSidePartUseRabbetDepth.Name = "chkSidePartUseRabbetDepth";
            this.chkSidePartUseRabbetDepth.UseVisualStyleBackColor = true;
            resources.ApplyResources(this.lblSidePartLineDistance, "lblSidePartLineDistance");
            this.lblSidePartLineDistance.Name = "lblSidePartLineDistance";
            this.optSidePartRepresentation.BackColor = Color.Transparent;
            this.optSidePartRepresentation.BackColorInternal = Color.Transparent;
            this.optSidePartRepresentation.BorderStyle = UIElementBorderStyle.Solid;
            item13.DataValue = 0;
            resources.ApplyResources(item13, "valueListItem13");
            item13.ForceApplyResources = "";
            item14.DataValue = 1;
            resources.ApplyResources(item14, "valueListItem14");
            item14.ForceApplyResources = "";
            item15.DataValue = 2;
            resources.ApplyResources(item15, "valueListItem15");
            item15.ForceApplyResources = "";
            item16.DataValue = 3;
            resources.ApplyResources(item16, "valueListItem16");
            item16.ForceApplyResources = "";
            this.optSidePartRepresentation.Items.AddRange(new ValueListItem[] { item13, item14, item15, item16 });
            this.optSidePartRepresentation.ItemSpacingHorizontal = 2;
            this.optSidePartRepresentation.ItemSpacingVertical = 2;
            resources.ApplyResources(this.optSidePartRepresentation, "optSidePartRepresentation");
            this.optSidePartRepresentation.Name = "optSidePartRepresentation";
            this.optSidePartRepresentation.TextIndentation = 2;
            this.numSidePartJambWidth.BackColor = Color.Transparent;
            this.numSidePartJambWidth.LabelWidth = 0x18;
            resources.ApplyResources(this.numSidePartJambWidth, "numSidePartJambWidth");
            this.numSidePartJambWidth.MaxValue = 1.0;
            this.numSidePartJambWidth.Name = "numSidePartJambWidth";
            this.numSidePartJambWidth.ValueType = NumericValueType.Length;
            this.numSidePartLineDistance.BackColor = Color.Transparent;
            this.numSidePartLineDistance.LabelWidth = 0x18;
            resources.ApplyResources(this.numSidePartLineDistance, "numSidePartLineDistance");
            this.numSidePartLineDistance.MaxValue = 1.0;
            this.numSidePartLineDistance.Name = "numSidePartLineDistance";
            this.numSidePartLineDistance.ValueType = NumericValueType.Length;
            resources.ApplyResources(this.lblSidePartJambWidth, "lblSidePartJambWidth");
            this.lblSidePartJambWidth.Name = "lblSidePartJambWidth";
            resources.ApplyResources(this.openingMeasurePropertiesControl1, "openingMeasurePropertiesControl1");
            this.openingMeasurePropertiesControl1.Name = "openingMeasurePropertiesControl1";
            base.Controls.Add(this.openingMeasurePropertiesControl1);
            base.Controls.Add(this.tabControl);
            base.Controls.Add(this.lblRepresentationType);
            base.Controls.Add(this.lblTopViewLineProps);
            base.Controls.Add(this.prvTopViewLineProps);
            base.Controls.Add(this.lblTopViewFillProps);
            base.Controls.Add(this.prvTopViewFillProps);
            base.Controls.Add(this.prvOuterEdgeLineProps);
            base.Controls.Add(this.prvInnerEdgeLineProps);
            base.Controls.Add(this.lblInnerEdgeLineProps);
            base.Controls.Add(this.optRepresentationType);
            base.Controls.Add(this.lblOuterEdgeLineProps);
            this.Name = "DoorRepTopViewPage";
            resources.ApplyResources(this, "$this");
            base.FinishedDialogPage += new CyFinishDialogEventHandler(this.DoorRepTopViewPage_FinishedDialogPage);
            ((ISupportInitialize) this.optRepresentationType).EndInit();
            this.tabControl.ResumeLayout(false);
            this.tabPageDefault.ResumeLayout(false);
            this.tabPageDefault.PerformLayout();
            ((ISupportInitialize) this.chkDoubleLineDoor).EndInit();
            ((ISupportInitialize) this.optDefaultRepresentation).EndInit();
            ((ISupportInitialize) this.numLineDistance).EndInit();
            this.tabPageSymbol.ResumeLayout(false);
            this.grpOffset.ResumeLayout(false);
            this.grpOffset.PerformLayout();
            ((ISupportInitialize) this.numOffsetY).EndInit();
            ((ISupportInitialize) this.numOffsetX).EndInit();
            this.grpScaling.ResumeLayout(false);
            this.grpScaling.PerformLayout();
            ((ISupportInitialize) this.optScaleDepth).EndInit();
            ((ISupportInitialize) this.optScaleWidth).EndInit();
            ((ISupportInitialize) this.numScaleDepth).EndInit();
            ((ISupportInitialize) this.numScaleWidth).EndInit();
            this.tabPageSideParts.ResumeLayout(false);
            this.tabPageSideParts.PerformLayout();
            ((ISupportInitialize) this.optSidePartRepresentation).EndInit();
            ((ISupportInitialize) this.numSidePartJambWidth).EndInit();
            ((ISupportInitialize) this.numSidePartLineDistance).EndInit();
            ((ISupportInitialize) this).EndInit();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        /// <summary>
        /// Runs when the dialog page finishes and adjusts only the MeasureInUse flag on the data.
        /// </summary>
        private void DoorRepTopViewPage_FinishedDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            DoorRepresentationProperties data = base.Data as DoorRepresentationProperties;
            // The flag is cleared only when the measure is not shown and was also not in use when
            // the page opened. If it was already in use at init, it stays set.
            if (((data != null) && !data.ShowMeasure) && !this.measureInUse)
            {
                data.MeasureInUse = false;
            }
        }

        /// <summary>
        /// The list is cleared first so that repeated init does not add duplicate entries. Entries
        /// follow Enum.GetValues order, which sorts by underlying value, and each label is looked
        /// up under "strPredef" plus the member name.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            this.cboPredefinedPresentation.Items.Clear();
            foreach (object obj2 in Enum.GetValues(typeof(PredefinedRepresentationType)))
            {
                this.cboPredefinedPresentation.Items.Add(global::Torvolio.CaltaRa.ResourceHelper.GetString(string.Format("strPredef{0}", obj2)));
            }
            DoorRepresentationProperties data = base.Data as DoorRepresentationProperties;
            if (data != null)
            {
                // The previews get the data's own property objects, and their PropertiesChanged
                // events mark the page as changed.
                this.prvTopViewLineProps.LineProperties = data.TopViewLineProps;
                this.prvTopViewFillProps.FillProperties = data.TopViewFillProps;
                this.prvInnerEdgeLineProps.LineProperties = data.InnerEdgeLineProps;
                this.prvOuterEdgeLineProps.LineProperties = data.OuterEdgeLineProps;
                this.measureInUse = data.MeasureInUse;
                this.openingMeasurePropertiesControl1.Construct(data, false);
            }
            // The base call comes after the list is filled, because loading the data sets
            // SelectedIndex, which needs the items to be present.
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Moves values between the controls and the data. The updatingDialogData flag is set while
        /// values are written, so a nested call in that time returns None and does not repeat the
        /// transfer.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (!base.updatingDialogData)
            {
                DoorRepresentationProperties data = base.Data as DoorRepresentationProperties;
                if (data == null)
                {
                    // Missing or wrongly typed data returns Error before the flag is set, so the
                    // flag cannot stay stuck.
                    return UpdateDialogDataResult.Error;
                }
                base.updatingDialogData = true;
                if (updateDialogData)
                {
                    // Option-set values are the integer DataValues set in InitializeComponent,
                    // cast here to the matching enums. The combo index is also cast directly,
                    // which matches only while the enum values run 0, 1, 2, ...
                    data.RepresentationType = (OpeningRepresentationType) this.optRepresentationType.Value;
                    data.DefaultRepresentationType = (DoorRepresentationProperties.DoorRepresentationType) this.optDefaultRepresentation.Value;
                    data.DoubleLineDoor = this.chkDoubleLineDoor.Checked;
                    data.LineDistance = this.numLineDistance.Value;
                    data.PredefinedRepresentation = (PredefinedRepresentationType) this.cboPredefinedPresentation.SelectedIndex;
                    data.ScaleWidth = (OpeningRepresentationProperties.ScaleWidthType) this.optScaleWidth.Value;
                    data.ScaleWidthValue = this.numScaleWidth.Value;
                    data.ScaleDepth = (OpeningRepresentationProperties.ScaleDepthType) this.optScaleDepth.Value;
                    data.ScaleDepthValue = this.numScaleDepth.Value;
                    data.Offset.x = this.numOffsetX.Value;
                    data.Offset.y = this.numOffsetY.Value;
                    // The checkbox shows the parts, while the data stores whether to hide them, so
                    // the value is inverted both ways.
                    data.HideDoorSideParts = !this.chkShowSideParts.Checked;
                    data.SidePartRepresentationType = (WindowRepresentationProperties.WindowRepresentationType) this.optSidePartRepresentation.Value;
                    data.SidePartLineDistance = this.numSidePartLineDistance.Value;
                    data.SidePartJambWidth = this.numSidePartJambWidth.Value;
                    data.SidePartUseRabbetDepth = this.chkSidePartUseRabbetDepth.Checked;
                }
                else
                {
                    // The load direction mirrors the save branch field by field, casting the enums
                    // back to int for the option sets.
                    this.optRepresentationType.Value = (int) data.RepresentationType;
                    this.optDefaultRepresentation.Value = (int) data.DefaultRepresentationType;
                    this.chkDoubleLineDoor.Checked = data.DoubleLineDoor;
                    this.numLineDistance.Value = data.LineDistance;
                    this.cboPredefinedPresentation.SelectedIndex = (int) data.PredefinedRepresentation;
                    this.optScaleWidth.Value = (int) data.ScaleWidth;
                    this.numScaleWidth.Value = data.ScaleWidthValue;
                    this.optScaleDepth.Value = (int) data.ScaleDepth;
                    this.numScaleDepth.Value = data.ScaleDepthValue;
                    this.numOffsetX.Value = data.Offset.x;
                    this.numOffsetY.Value = data.Offset.y;
                    this.chkShowSideParts.Checked = !data.HideDoorSideParts;
                    this.optSidePartRepresentation.Value = (int) data.SidePartRepresentationType;
                    this.numSidePartLineDistance.Value = data.SidePartLineDistance;
                    this.numSidePartJambWidth.Value = data.SidePartJambWidth;
                    this.chkSidePartUseRabbetDepth.Checked = data.SidePartUseRabbetDepth;
                }
                // Runs after either direction, so enabled states always match the values just
                // saved or loaded.
                this.UpdateControlStates(data);
                base.updatingDialogData = false;
                // A true flag (controls into data) reports SaveDialogOnly; a false flag reports
                // LoadDialogOnly.
                return (!updateDialogData ? UpdateDialogDataResult.LoadDialogOnly : UpdateDialogDataResult.SaveDialogOnly);
            }
            return UpdateDialogDataResult.None;
        }
    }
}
