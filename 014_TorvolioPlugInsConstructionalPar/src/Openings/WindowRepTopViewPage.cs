/*
 * Provides a dialog page that edits a WindowRepresentationProperties object's top-view settings:
 * representation types, line distance, jamb width, symbol scaling and offset, sill text flags and
 * the line and fill previews. The constructor either builds every control at once or, in
 * pre-initialize mode, loads only the page size and text, leaving the controls to be built later
 * by PostInitialize. OnInitDialogPage binds the previews and the measure control to the data and
 * records whether a measure was in use. UpdateDialogData then copies values between the controls
 * and the data in either direction, guarded by a flag. Each control change is routed to
 * OnNonVisualParamChanged, and on finish the page may reset the data's MeasureInUse.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Text;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// CyUserDialogPage used to set pre-defined opening structure properties /topview representation general properties.
	/// </summary>
	public class WindowRepTopViewPage : CyUserDialogPage
	{
		#region fields

		/// <summary>
		/// Define representation type
		/// </summary>
		private Infragistics.Win.UltraWinEditors.UltraOptionSet optRepresentationType;

		/// <summary>
		/// Preview for the outer edge line properties
		/// </summary>
		private LinePropertiesPreview prvOuterEdgeLineProps;

		/// <summary>
		/// Preview for the inner edge line properties
		/// </summary>
		private LinePropertiesPreview prvInnerEdgeLineProps;

		private Label lblInnerEdgeLineProps;

		private Label lblOuterEdgeLineProps;

		/// <summary>
		/// Preview bound to the top-view fill properties; its PropertiesChanged event is forwarded
		/// through OnPropertiesChanged.
		/// </summary>
		private FillPropertiesPreview prvTopViewFillProps;

		private Label lblTopViewFillProps;

		private LinePropertiesPreview prvTopViewLineProps;

		private Label lblTopViewLineProps;
		/// <summary>
		/// Holds two tabs: tabPageDefault for representation, distance and jamb settings, and
		/// tabPageSymbol for the scaling and offset groups.
		/// </summary>
		private TabControl tabControl;
		private TabPage tabPageDefault;
		private CheckBox chkUseRabbetDepth;
		private Label lblLineDistance;
		private UltraOptionSet optDefaultRepresentation;
		/// <summary>
		/// Length editors for jamb width and line distance; InitializeComponent caps both at 1 and
		/// sets no minimum.
		/// </summary>
		private NumericEditor numJambWidth;
		private NumericEditor numLineDistance;
		private Label lblJambWidth;
		private TabPage tabPageSymbol;
		private GroupBox grpOffset;
		private Label lblOffsetY;
		private Label lblOffsetX;
		/// <summary>
		/// Offset editors limited by InitializeComponent to the range -10 to 10; their values map
		/// to Offset.y and Offset.x.
		/// </summary>
		private NumericEditor numOffsetY;
		private NumericEditor numOffsetX;
		private GroupBox grpScaling;
		private Label lblScaleDepth;
		private UltraOptionSet optScaleDepth;
		private Label lblScaleWidth;
		private UltraOptionSet optScaleWidth;
		/// <summary>
		/// Scale value editors capped at 1; they pair with the optScaleDepth and optScaleWidth
		/// option sets.
		/// </summary>
		private NumericEditor numScaleDepth;
		private NumericEditor numScaleWidth;
		private CheckBox chkShowSillText;
		private CheckBox chkShowSillTextDimension;
	    private Label lblRepresentationType;
		private CheckBox chkShowFinishedSillHeight;
	    /// <summary>
	    /// Receives the data through Construct in OnInitDialogPage rather than through
	    /// UpdateDialogData.
	    /// </summary>
	    private OpeningMeasurePropertiesControl openingMeasurePropertiesControl1;

		/// <summary>
		/// Designer components container
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Measure in use state of the data when the page was initialized
		/// </summary>
		private bool measureInUse;
        #endregion

		#region constructors and destructors

		/// <summary>
		/// Default constructor
		/// </summary>
		public WindowRepTopViewPage()
			: this(false)
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="preInitialize">Flag indicating if the page will be fully initialized or only partially for pre-initialization
		/// purpose. When true pre-initialization is applied to the page. When false pre-initialization is not applied which is 
		/// normal usage mode.</param>
		public WindowRepTopViewPage(bool preInitialize)
		{
			// In pre-initialize mode no controls exist yet, so OnInitDialogPage and
			// UpdateDialogData must not run until PostInitialize has built them.
			if (preInitialize)
			{
				this.preInitialized = true;

				// non time consuming part of the 'InitializeComponent'. It is used in conjunction with CyUserDialog pre-initialization mechanism. 
				// The call to 'InitializeComponent' is split in two parts. This part create the page non expensive part. It creates only the 
				// page size and text which are needed by dialog to be displayed. The expensive part of initialization is done by another call to 
				// 'InitializeComponent' done latter.

				ResourceManager resources = new ResourceManager(typeof(WindowRepTopViewPage));
				// Only the size and caption are read here, from the same resources that
				// InitializeComponent applies later.
				this.preInitSize = ((Size)(resources.GetObject("$this.Size")));
				this.preInitText = resources.GetString("$this.Text");
			}
			else
			{
				// Normal path: builds the controls and wires their change handlers immediately.
				this.InitializePage();
			}

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}

			base.Dispose(disposing);
		}

		#endregion

		#region methods

		/// <summary>
		/// Called when the full initialiazation of this page is desired. It should initialize everything that was not initialized on the 
		/// <see cref="CyUserDialogPage"/> constructor. Also it applies visual styles if the library is configured to use it.
		/// </summary>
		/// <remarks>
		/// It must be implemented to cause all non time consuming initialization to occur. When finished it may call the same method on 
		/// the base class to apply visual styles.
		/// </remarks>
		public override void PostInitialize()
		{
			// Expects a page created with preInitialize true; on a page that is already fully
			// built, InitializePage would run InitializeComponent a second time.
			base.PostInitialize();
			this.InitializePage();
		}

		/// <summary>
		/// Called to Initialize the dialog page
		/// </summary>
		/// <param name="sender">Object where the event handler is attached.</param>
		/// <param name="e">Event data.</param>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// Data of any other type leaves the previews unbound and measureInUse false.
			WindowRepresentationProperties winProps = this.Data as WindowRepresentationProperties;
			if (winProps != null)
			{
				// UpdateDialogData never touches these four previews; they are bound only here,
				// and their edits arrive through PropertiesChanged.
				this.prvTopViewLineProps.LineProperties = winProps.TopViewLineProps;
				this.prvTopViewFillProps.FillProperties = winProps.TopViewFillProps;
				this.prvInnerEdgeLineProps.LineProperties = winProps.InnerEdgeLineProps;
				this.prvOuterEdgeLineProps.LineProperties = winProps.OuterEdgeLineProps;
                // Captured once, so WindowRepTopViewPage_FinishedDialogPage can compare against
                // the state at opening.
                measureInUse = winProps.MeasureInUse;
			}

		    // Called outside the null check, so it receives null when Data is not a
		    // WindowRepresentationProperties.
		    this.openingMeasurePropertiesControl1.Construct(winProps, true);

			base.OnInitDialogPage(sender, e);
		}

		/// <summary>
		/// Called when the page needed to update its internal values with the 'data'.
		/// </summary>
		/// <param name="updateDialogData">Indicates whether the page contents is to be updated with the data held
		/// by the dialog page ('true'), or if the dialog page content is to be updated with the values stored in the wrapped tientity
		/// data model ('false').</param>
		/// <returns>Result of the page content update.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// The flag is set before any value is copied and cleared just before returning, so a
			// nested call made while controls are being written returns at once.
			if (this.updatingDialogData)
			{
				// avoid recursion from sender like checkboxes, because distance num editor change (DataModelView - Controller Error)
				return UpdateDialogDataResult.NoUpdateNeeded;
			}

			WindowRepresentationProperties winProps = this.Data as WindowRepresentationProperties;
			if (winProps == null)
			{
				// With no usable data, neither direction is attempted.
				return UpdateDialogDataResult.Canceled;
			}

			this.updatingDialogData = true;

			UpdateDialogDataResult retValue = UpdateDialogDataResult.NoUpdateNeeded;
			// true copies control values into the data; false loads the data into the controls.
			if (updateDialogData)
			{
				// An option set's Value is the DataValue of the selected item (0, 1 or 2 here, 0
				// to 3 for optDefaultRepresentation). It is cast straight to the enum, so the item
				// DataValues must match the enum's numeric values.
				winProps.RepresentationType = (OpeningRepresentationType)this.optRepresentationType.Value;
				winProps.DefaultRepresentationType = (WindowRepresentationProperties.WindowRepresentationType)this.optDefaultRepresentation.Value;

				winProps.LineDistance = this.numLineDistance.Value;
				winProps.JambWidth = this.numJambWidth.Value;
				winProps.UseRabbetDepth = this.chkUseRabbetDepth.Checked;

				winProps.ScaleWidth = (OpeningRepresentationProperties.ScaleWidthType)this.optScaleWidth.Value;
				winProps.ScaleWidthValue = this.numScaleWidth.Value;
				winProps.ScaleDepth = (OpeningRepresentationProperties.ScaleDepthType)this.optScaleDepth.Value;
				winProps.ScaleDepthValue = this.numScaleDepth.Value;
				winProps.Offset.x = this.numOffsetX.Value;
				winProps.Offset.y = this.numOffsetY.Value;

				winProps.ShowSillText = this.chkShowSillText.Checked;
				winProps.ShowSillTextDimension = this.chkShowSillTextDimension.Checked;
				winProps.ShowFinishedSillHeight = chkShowFinishedSillHeight.Checked;

				// This direction always reports PageDataCorrected, whether or not any value
				// actually changed.
				retValue = UpdateDialogDataResult.PageDataCorrected;
			}
			else
			{
				// Writing each control here raises the ValueChanged or CheckedChanged handlers
				// wired in InitializePage; the updatingDialogData flag keeps that from re-entering
				// this method.
				this.optRepresentationType.Value = (int)winProps.RepresentationType;
				this.optDefaultRepresentation.Value = (int)winProps.DefaultRepresentationType;

				this.numLineDistance.Value = winProps.LineDistance;
				this.numJambWidth.Value = winProps.JambWidth;
				this.chkUseRabbetDepth.Checked = winProps.UseRabbetDepth;

				this.optScaleWidth.Value = (int)winProps.ScaleWidth;
				this.numScaleWidth.Value = winProps.ScaleWidthValue;
				this.optScaleDepth.Value = (int)winProps.ScaleDepth;
				this.numScaleDepth.Value = winProps.ScaleDepthValue;
				this.numOffsetX.Value = winProps.Offset.x;
				this.numOffsetY.Value = winProps.Offset.y;

				this.chkShowSillText.Checked = winProps.ShowSillText;
				this.chkShowSillTextDimension.Checked = winProps.ShowSillTextDimension;
				this.chkShowFinishedSillHeight.Checked = winProps.ShowFinishedSillHeight;
				// Loading from the data always reports DataValuesCorrected.
				retValue = UpdateDialogDataResult.DataValuesCorrected;
			}
			// Runs in both directions, so the dimension checkbox is usable only while sill text is
			// checked. Its enabled state is refreshed only here; no dedicated CheckedChanged
			// handler updates it.
			this.chkShowSillTextDimension.Enabled = this.chkShowSillText.Checked;

			this.updatingDialogData = false;

			return retValue;
		}

		/// <summary>
		/// This method is the delegate of the <see cref="PropertiesChangedEventHandler"/> event invoked when the non-visual parameters of the page
		/// are changed.
		/// </summary>
		/// <param name="sender">Objecto from where the event comes.</param>
		/// <param name="e">Event data.</param>
		private void OnPropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			// Adapts the preview event signature so the four previews share the change path used
			// by the other controls.
			this.OnNonVisualParamChanged(sender, e);
		}

		/// <summary>
		/// Initializes fields managed by the form designer and fields needed to a proper initialization of the page.
		/// </summary>
		private void InitializePage()
		{
			// Controls must exist before their events can be subscribed.
			this.InitializeComponent();
			// These 14 subscriptions cover the option sets, checkboxes and numeric editors; the
			// four previews are wired in InitializeComponent.
			this.optRepresentationType.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.chkShowSillText.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.chkShowSillTextDimension.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.chkShowFinishedSillHeight.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.optDefaultRepresentation.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.numJambWidth.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.numLineDistance.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.chkUseRabbetDepth.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.optScaleDepth.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.optScaleWidth.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.numScaleDepth.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.numScaleWidth.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.numOffsetX.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.numOffsetY.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
		}

		/// <summary>
		/// Creates and lays out the controls of the page.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WindowRepTopViewPage));
			Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem6 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem7 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem8 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem9 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem10 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem11 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem12 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem13 = new Infragistics.Win.ValueListItem();
			this.prvOuterEdgeLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.prvInnerEdgeLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.lblInnerEdgeLineProps = new System.Windows.Forms.Label();
			this.optRepresentationType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.lblOuterEdgeLineProps = new System.Windows.Forms.Label();
			this.prvTopViewFillProps = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
			this.lblTopViewFillProps = new System.Windows.Forms.Label();
			this.prvTopViewLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.lblTopViewLineProps = new System.Windows.Forms.Label();
			this.tabControl = new System.Windows.Forms.TabControl();
			this.tabPageDefault = new System.Windows.Forms.TabPage();
			this.chkUseRabbetDepth = new System.Windows.Forms.CheckBox();
			this.lblLineDistance = new System.Windows.Forms.Label();
			this.optDefaultRepresentation = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.numJambWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numLineDistance = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblJambWidth = new System.Windows.Forms.Label();
			this.tabPageSymbol = new System.Windows.Forms.TabPage();
			this.grpOffset = new System.Windows.Forms.GroupBox();
			this.lblOffsetY = new System.Windows.Forms.Label();
			this.lblOffsetX = new System.Windows.Forms.Label();
			this.numOffsetY = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numOffsetX = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpScaling = new System.Windows.Forms.GroupBox();
			this.lblScaleDepth = new System.Windows.Forms.Label();
			this.optScaleDepth = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.lblScaleWidth = new System.Windows.Forms.Label();
			this.optScaleWidth = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.numScaleDepth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numScaleWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.chkShowSillText = new System.Windows.Forms.CheckBox();
			this.chkShowSillTextDimension = new System.Windows.Forms.CheckBox();
			this.lblRepresentationType = new System.Windows.Forms.Label();
			this.chkShowFinishedSillHeight = new System.Windows.Forms.CheckBox();
			this.openingMeasurePropertiesControl1 = new Torvolio.PlugIns.ConstructionalParts.Openings.OpeningMeasurePropertiesControl();
			((System.ComponentModel.ISupportInitialize)(this.optRepresentationType)).BeginInit();
			this.tabControl.SuspendLayout();
			this.tabPageDefault.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.optDefaultRepresentation)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numJambWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numLineDistance)).BeginInit();
			this.tabPageSymbol.SuspendLayout();
			this.grpOffset.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numOffsetY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numOffsetX)).BeginInit();
			this.grpScaling.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.optScaleDepth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.optScaleWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numScaleDepth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numScaleWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// prvOuterEdgeLineProps
			// 
			this.prvOuterEdgeLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvOuterEdgeLineProps, "prvOuterEdgeLineProps");
			this.prvOuterEdgeLineProps.Name = "prvOuterEdgeLineProps";
			this.prvOuterEdgeLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnPropertiesChanged);
			// 
			// prvInnerEdgeLineProps
			// 
			this.prvInnerEdgeLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvInnerEdgeLineProps, "prvInnerEdgeLineProps");
			this.prvInnerEdgeLineProps.Name = "prvInnerEdgeLineProps";
			this.prvInnerEdgeLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnPropertiesChanged);
			// 
			// lblInnerEdgeLineProps
			// 
			resources.ApplyResources(this.lblInnerEdgeLineProps, "lblInnerEdgeLineProps");
			this.lblInnerEdgeLineProps.Name = "lblInnerEdgeLineProps";
			// 
			// optRepresentationType
			// 
			this.optRepresentationType.BackColor = System.Drawing.Color.Transparent;
			this.optRepresentationType.BackColorInternal = System.Drawing.Color.Transparent;
			this.optRepresentationType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem1.DataValue = 0;
			resources.ApplyResources(valueListItem1, "valueListItem1");
			valueListItem1.ForceApplyResources = "";
			valueListItem2.DataValue = 1;
			resources.ApplyResources(valueListItem2, "valueListItem2");
			valueListItem2.ForceApplyResources = "";
			valueListItem3.DataValue = 2;
			resources.ApplyResources(valueListItem3, "valueListItem3");
			valueListItem3.ForceApplyResources = "";
			this.optRepresentationType.Items.Add(valueListItem1);
			this.optRepresentationType.Items.Add(valueListItem2);
			this.optRepresentationType.Items.Add(valueListItem3);
			this.optRepresentationType.ItemSpacingHorizontal = 2;
			this.optRepresentationType.ItemSpacingVertical = 2;
			resources.ApplyResources(this.optRepresentationType, "optRepresentationType");
			this.optRepresentationType.Name = "optRepresentationType";
			this.optRepresentationType.TextIndentation = 2;
			// 
			// lblOuterEdgeLineProps
			// 
			resources.ApplyResources(this.lblOuterEdgeLineProps, "lblOuterEdgeLineProps");
			this.lblOuterEdgeLineProps.Name = "lblOuterEdgeLineProps";
			// 
			// prvTopViewFillProps
			// 
			this.prvTopViewFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
			this.prvTopViewFillProps.FillProperties = null;
			resources.ApplyResources(this.prvTopViewFillProps, "prvTopViewFillProps");
			this.prvTopViewFillProps.Name = "prvTopViewFillProps";
			this.prvTopViewFillProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnPropertiesChanged);
			// 
			// lblTopViewFillProps
			// 
			resources.ApplyResources(this.lblTopViewFillProps, "lblTopViewFillProps");
			this.lblTopViewFillProps.Name = "lblTopViewFillProps";
			// 
			// prvTopViewLineProps
			// 
			this.prvTopViewLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvTopViewLineProps, "prvTopViewLineProps");
			this.prvTopViewLineProps.Name = "prvTopViewLineProps";
			this.prvTopViewLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnPropertiesChanged);
			// 
			// lblTopViewLineProps
			// 
			resources.ApplyResources(this.lblTopViewLineProps, "lblTopViewLineProps");
			this.lblTopViewLineProps.Name = "lblTopViewLineProps";
			// 
			// tabControl
			// 
			this.tabControl.Controls.Add(this.tabPageDefault);
			this.tabControl.Controls.Add(this.tabPageSymbol);
			resources.ApplyResources(this.tabControl, "tabControl");
			this.tabControl.Name = "tabControl";
			this.tabControl.SelectedIndex = 0;
			// 
			// tabPageDefault
			// 
			this.tabPageDefault.BackColor = System.Drawing.Color.Transparent;
			this.tabPageDefault.Controls.Add(this.chkUseRabbetDepth);
			this.tabPageDefault.Controls.Add(this.lblLineDistance);
			this.tabPageDefault.Controls.Add(this.optDefaultRepresentation);
			this.tabPageDefault.Controls.Add(this.numJambWidth);
			this.tabPageDefault.Controls.Add(this.numLineDistance);
			this.tabPageDefault.Controls.Add(this.lblJambWidth);
			resources.ApplyResources(this.tabPageDefault, "tabPageDefault");
			this.tabPageDefault.Name = "tabPageDefault";
			this.tabPageDefault.UseVisualStyleBackColor = true;
			// 
			// chkUseRabbetDepth
			// 
			resources.ApplyResources(this.chkUseRabbetDepth, "chkUseRabbetDepth");
			this.chkUseRabbetDepth.Name = "chkUseRabbetDepth";
			this.chkUseRabbetDepth.UseVisualStyleBackColor = true;
			// 
			// lblLineDistance
			// 
			resources.ApplyResources(this.lblLineDistance, "lblLineDistance");
			this.lblLineDistance.Name = "lblLineDistance";
			// 
			// optDefaultRepresentation
			// 
			this.optDefaultRepresentation.BackColor = System.Drawing.Color.Transparent;
			this.optDefaultRepresentation.BackColorInternal = System.Drawing.Color.Transparent;
			this.optDefaultRepresentation.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem4.DataValue = 0;
			resources.ApplyResources(valueListItem4, "valueListItem4");
			valueListItem4.ForceApplyResources = "";
			valueListItem5.DataValue = 1;
			resources.ApplyResources(valueListItem5, "valueListItem5");
			valueListItem5.ForceApplyResources = "";
			valueListItem6.DataValue = 2;
			resources.ApplyResources(valueListItem6, "valueListItem6");
			valueListItem6.ForceApplyResources = "";
			valueListItem7.DataValue = 3;
			resources.ApplyResources(valueListItem7, "valueListItem7");
			valueListItem7.ForceApplyResources = "";
			this.optDefaultRepresentation.Items.Add(valueListItem4);
			this.optDefaultRepresentation.Items.Add(valueListItem5);
			this.optDefaultRepresentation.Items.Add(valueListItem6);
			this.optDefaultRepresentation.Items.Add(valueListItem7);
			this.optDefaultRepresentation.ItemSpacingHorizontal = 2;
			this.optDefaultRepresentation.ItemSpacingVertical = 2;
			resources.ApplyResources(this.optDefaultRepresentation, "optDefaultRepresentation");
			this.optDefaultRepresentation.Name = "optDefaultRepresentation";
			this.optDefaultRepresentation.TextIndentation = 2;
			// 
			// numJambWidth
			// 
			this.numJambWidth.BackColor = System.Drawing.Color.Transparent;
			this.numJambWidth.LabelWidth = 24;
			resources.ApplyResources(this.numJambWidth, "numJambWidth");
			this.numJambWidth.MaxValue = 1D;
			this.numJambWidth.Name = "numJambWidth";
			this.numJambWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// numLineDistance
			// 
			this.numLineDistance.BackColor = System.Drawing.Color.Transparent;
			this.numLineDistance.LabelWidth = 24;
			resources.ApplyResources(this.numLineDistance, "numLineDistance");
			this.numLineDistance.MaxValue = 1D;
			this.numLineDistance.Name = "numLineDistance";
			this.numLineDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lblJambWidth
			// 
			resources.ApplyResources(this.lblJambWidth, "lblJambWidth");
			this.lblJambWidth.Name = "lblJambWidth";
			// 
			// tabPageSymbol
			// 
			this.tabPageSymbol.BackColor = System.Drawing.Color.Transparent;
			this.tabPageSymbol.Controls.Add(this.grpOffset);
			this.tabPageSymbol.Controls.Add(this.grpScaling);
			resources.ApplyResources(this.tabPageSymbol, "tabPageSymbol");
			this.tabPageSymbol.Name = "tabPageSymbol";
			this.tabPageSymbol.UseVisualStyleBackColor = true;
			// 
			// grpOffset
			// 
			this.grpOffset.Controls.Add(this.lblOffsetY);
			this.grpOffset.Controls.Add(this.lblOffsetX);
			this.grpOffset.Controls.Add(this.numOffsetY);
			this.grpOffset.Controls.Add(this.numOffsetX);
			resources.ApplyResources(this.grpOffset, "grpOffset");
			this.grpOffset.Name = "grpOffset";
			this.grpOffset.TabStop = false;
			// 
			// lblOffsetY
			// 
			resources.ApplyResources(this.lblOffsetY, "lblOffsetY");
			this.lblOffsetY.Name = "lblOffsetY";
			// 
			// lblOffsetX
			// 
			resources.ApplyResources(this.lblOffsetX, "lblOffsetX");
			this.lblOffsetX.Name = "lblOffsetX";
			// 
			// numOffsetY
			// 
			this.numOffsetY.BackColor = System.Drawing.Color.Transparent;
			this.numOffsetY.LabelWidth = 24;
			resources.ApplyResources(this.numOffsetY, "numOffsetY");
			this.numOffsetY.MaxValue = 10D;
			this.numOffsetY.MinValue = -10D;
			this.numOffsetY.Name = "numOffsetY";
			this.numOffsetY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// numOffsetX
			// 
			this.numOffsetX.BackColor = System.Drawing.Color.Transparent;
			this.numOffsetX.LabelWidth = 24;
			resources.ApplyResources(this.numOffsetX, "numOffsetX");
			this.numOffsetX.MaxValue = 10D;
			this.numOffsetX.MinValue = -10D;
			this.numOffsetX.Name = "numOffsetX";
			this.numOffsetX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// grpScaling
			// 
			this.grpScaling.Controls.Add(this.lblScaleDepth);
			this.grpScaling.Controls.Add(this.optScaleDepth);
			this.grpScaling.Controls.Add(this.lblScaleWidth);
			this.grpScaling.Controls.Add(this.optScaleWidth);
			this.grpScaling.Controls.Add(this.numScaleDepth);
			this.grpScaling.Controls.Add(this.numScaleWidth);
			resources.ApplyResources(this.grpScaling, "grpScaling");
			this.grpScaling.Name = "grpScaling";
			this.grpScaling.TabStop = false;
			// 
			// lblScaleDepth
			// 
			resources.ApplyResources(this.lblScaleDepth, "lblScaleDepth");
			this.lblScaleDepth.Name = "lblScaleDepth";
			// 
			// optScaleDepth
			// 
			this.optScaleDepth.BackColor = System.Drawing.Color.Transparent;
			this.optScaleDepth.BackColorInternal = System.Drawing.Color.Transparent;
			this.optScaleDepth.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem8.DataValue = 0;
			resources.ApplyResources(valueListItem8, "valueListItem8");
			valueListItem8.ForceApplyResources = "";
			valueListItem9.DataValue = 1;
			resources.ApplyResources(valueListItem9, "valueListItem9");
			valueListItem9.ForceApplyResources = "";
			valueListItem10.DataValue = 2;
			resources.ApplyResources(valueListItem10, "valueListItem10");
			valueListItem10.ForceApplyResources = "";
			this.optScaleDepth.Items.Add(valueListItem8);
			this.optScaleDepth.Items.Add(valueListItem9);
			this.optScaleDepth.Items.Add(valueListItem10);
			this.optScaleDepth.ItemSpacingVertical = 2;
			resources.ApplyResources(this.optScaleDepth, "optScaleDepth");
			this.optScaleDepth.Name = "optScaleDepth";
			this.optScaleDepth.TextIndentation = 2;
			// 
			// lblScaleWidth
			// 
			resources.ApplyResources(this.lblScaleWidth, "lblScaleWidth");
			this.lblScaleWidth.Name = "lblScaleWidth";
			// 
			// optScaleWidth
			// 
			this.optScaleWidth.BackColor = System.Drawing.Color.Transparent;
			this.optScaleWidth.BackColorInternal = System.Drawing.Color.Transparent;
			this.optScaleWidth.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem11.DataValue = 0;
			resources.ApplyResources(valueListItem11, "valueListItem11");
			valueListItem11.ForceApplyResources = "";
			valueListItem12.DataValue = 1;
			resources.ApplyResources(valueListItem12, "valueListItem12");
			valueListItem12.ForceApplyResources = "";
			valueListItem13.DataValue = 2;
			resources.ApplyResources(valueListItem13, "valueListItem13");
			valueListItem13.ForceApplyResources = "";
			this.optScaleWidth.Items.Add(valueListItem11);
			this.optScaleWidth.Items.Add(valueListItem12);
			this.optScaleWidth.Items.Add(valueListItem13);
			this.optScaleWidth.ItemSpacingVertical = 2;
			resources.ApplyResources(this.optScaleWidth, "optScaleWidth");
			this.optScaleWidth.Name = "optScaleWidth";
			this.optScaleWidth.TextIndentation = 2;
			// 
			// numScaleDepth
			// 
			this.numScaleDepth.BackColor = System.Drawing.Color.Transparent;
			this.numScaleDepth.LabelWidth = 24;
			resources.ApplyResources(this.numScaleDepth, "numScaleDepth");
			this.numScaleDepth.MaxValue = 1D;
			this.numScaleDepth.Name = "numScaleDepth";
			this.numScaleDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// numScaleWidth
			// 
			this.numScaleWidth.BackColor = System.Drawing.Color.Transparent;
			this.numScaleWidth.LabelWidth = 24;
			resources.ApplyResources(this.numScaleWidth, "numScaleWidth");
			this.numScaleWidth.MaxValue = 1D;
			this.numScaleWidth.Name = "numScaleWidth";
			this.numScaleWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// chkShowSillText
			// 
			resources.ApplyResources(this.chkShowSillText, "chkShowSillText");
			this.chkShowSillText.Name = "chkShowSillText";
			this.chkShowSillText.UseVisualStyleBackColor = true;
			// 
			// chkShowSillTextDimension
			// 
			resources.ApplyResources(this.chkShowSillTextDimension, "chkShowSillTextDimension");
			this.chkShowSillTextDimension.Name = "chkShowSillTextDimension";
			this.chkShowSillTextDimension.UseVisualStyleBackColor = true;
			// 
			// lblRepresentationType
			// 
			resources.ApplyResources(this.lblRepresentationType, "lblRepresentationType");
			this.lblRepresentationType.Name = "lblRepresentationType";
			// 
			// chkShowFinishedSillHeight
			// 
			resources.ApplyResources(this.chkShowFinishedSillHeight, "chkShowFinishedSillHeight");
			this.chkShowFinishedSillHeight.Name = "chkShowFinishedSillHeight";
			this.chkShowFinishedSillHeight.UseVisualStyleBackColor = true;
			// 
			// openingMeasurePropertiesControl1
			// 
			resources.ApplyResources(this.openingMeasurePropertiesControl1, "openingMeasurePropertiesControl1");
			this.openingMeasurePropertiesControl1.Name = "openingMeasurePropertiesControl1";
			// 
			// WindowRepTopViewPage
			// 
			this.Controls.Add(this.openingMeasurePropertiesControl1);
			this.Controls.Add(this.chkShowFinishedSillHeight);
			this.Controls.Add(this.lblRepresentationType);
			this.Controls.Add(this.chkShowSillTextDimension);
			this.Controls.Add(this.chkShowSillText);
			this.Controls.Add(this.tabControl);
			this.Controls.Add(this.lblTopViewLineProps);
			this.Controls.Add(this.prvTopViewLineProps);
			this.Controls.Add(this.lblTopViewFillProps);
			this.Controls.Add(this.prvTopViewFillProps);
			this.Controls.Add(this.prvOuterEdgeLineProps);
			this.Controls.Add(this.prvInnerEdgeLineProps);
			this.Controls.Add(this.lblInnerEdgeLineProps);
			this.Controls.Add(this.optRepresentationType);
			this.Controls.Add(this.lblOuterEdgeLineProps);
			this.Name = "WindowRepTopViewPage";
			resources.ApplyResources(this, "$this");
			this.FinishedDialogPage += new Torvolio.CyGUI.Base.CyFinishDialogEventHandler(this.WindowRepTopViewPage_FinishedDialogPage);
			((System.ComponentModel.ISupportInitialize)(this.optRepresentationType)).EndInit();
			this.tabControl.ResumeLayout(false);
			this.tabPageDefault.ResumeLayout(false);
			this.tabPageDefault.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.optDefaultRepresentation)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numJambWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numLineDistance)).EndInit();
			this.tabPageSymbol.ResumeLayout(false);
			this.grpOffset.ResumeLayout(false);
			this.grpOffset.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numOffsetY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numOffsetX)).EndInit();
			this.grpScaling.ResumeLayout(false);
			this.grpScaling.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.optScaleDepth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.optScaleWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numScaleDepth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numScaleWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

	    /// <summary>
	    /// Subscribed in InitializeComponent to FinishedDialogPage.
	    /// </summary>
	    private void WindowRepTopViewPage_FinishedDialogPage(object sender, CyFinishDialogEventArgs e)
	    {
            WindowRepresentationProperties winProps = this.Data as WindowRepresentationProperties;
            // Trace: if MeasureInUse was false when the page opened and ShowMeasure is false at
            // finish, MeasureInUse is forced back to false. If MeasureInUse was true at opening,
            // it is left unchanged whatever ShowMeasure is.
            if (winProps != null && !winProps.ShowMeasure && !measureInUse)
            {
                winProps.MeasureInUse = false;
            }
        }

        #endregion
    }
}
