/*
 * Shows one group file from a catalog in a 3D preview and a details page, and lets the user change
 * its drop mode and default Z and step to neighbouring files. ReadInfoData loads the file into the
 * preview and fills the labels. StoreInitialData then records the object's drop mode and default Z
 * as a baseline and fills the editors. Before moving to another file, CheckDataChange compares the
 * object's values with that baseline and asks whether to save; closing with OK saves without
 * asking. Navigation uses either a list of catalog items with an index, or the siblings of a tree
 * node.
 */
namespace Torvolio.CyCatalog
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Torvolio.CyCore.Serialization;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
using CatalogTreeView = Torvolio.CyGUI.Controls.CatalogTreeView;
    using Torvolio.CyMath;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.IO;
    using Torvolio.CyVisu.Files;
    using Torvolio.CyVisu.Public;
    using Torvolio.Preview;
    using Infragistics.Win.UltraWinTabControl;

    /// <summary>
    /// Methods and properties of the InfoGroup dialog.
    /// </summary>
    public class InfoGroup : CyDialog
    {
        #region Defines.

        /// <summary>
        /// The tab panel.
        /// </summary>
        private System.Windows.Forms.Panel tabPanel;

        /// <summary>
        /// The tab control.
        /// </summary>
        private Infragistics.Win.UltraWinTabControl.UltraTabControl tabControl;

        /// <summary>
        /// The view page.
        /// </summary>
        private Infragistics.Win.UltraWinTabControl.UltraTabPageControl pageView;

        /// <summary>
        /// The details page.
        /// </summary>
        private Infragistics.Win.UltraWinTabControl.UltraTabPageControl pageDetails;

        /// <summary>
        /// The common group box.
        /// </summary>
        private Infragistics.Win.Misc.UltraGroupBox grpCommon;

        /// <summary>
        /// The page panel.
        /// </summary>
        private System.Windows.Forms.Panel pagePanel;

        /// <summary>
        /// The preview panel.
        /// </summary>
        private System.Windows.Forms.Panel prvPanel;

        /// <summary>
        /// The preview control.
        /// </summary>
        private Torvolio.Preview.TorvolioPreview torvolioPreview;

        /// <summary>
        /// The shared controls page.
        /// </summary>
        private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage;

        /// <summary>
        /// The product value label.
        /// </summary>
        private System.Windows.Forms.Label lblProductValue;

        /// <summary>
        /// The product label.
        /// </summary>
        private System.Windows.Forms.Label lblProduct;

        /// <summary>
        /// The depth label.
        /// </summary>
        private System.Windows.Forms.Label lblDepth;

        /// <summary>
        /// The height label.
        /// </summary>
        private System.Windows.Forms.Label lblHeight;

        /// <summary>
        /// The width label.
        /// </summary>
        private System.Windows.Forms.Label lblWidth;

        /// <summary>
        /// The path label.
        /// </summary>
        private System.Windows.Forms.Label lblPath;

        /// <summary>
        /// The path value label.
        /// </summary>
        private Torvolio.CyGUI.Controls.PathLabel lblPathValue;

        /// <summary>
        /// The width editor.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numWidth;

        /// <summary>
        /// The height editor.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;

        /// <summary>
        /// The depth editor.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numDepth;

        /// <summary>
        /// The data group box.
        /// </summary>
        private Infragistics.Win.Misc.UltraGroupBox grpData;

        /// <summary>
        /// The default z editor.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numDefaultZ;

        /// <summary>
        /// The default z label.
        /// </summary>
        private System.Windows.Forms.Label lblDefaultZ;

        /// <summary>
        /// The company link label.
        /// </summary>
        private System.Windows.Forms.Label lblCompanyLink;

        /// <summary>
        /// The product link label.
        /// </summary>
        private System.Windows.Forms.Label lblProductLink;

        /// <summary>
        /// The company value label.
        /// </summary>
        private System.Windows.Forms.Label lblCompanyValue;

        /// <summary>
        /// The company label.
        /// </summary>
        private System.Windows.Forms.Label lblCompany;

        /// <summary>
        /// The product link.
        /// </summary>
        private Torvolio.CyGUI.Controls.CyLinkLabel lnkProductLink;

        /// <summary>
        /// The company link.
        /// </summary>
        private Torvolio.CyGUI.Controls.CyLinkLabel lnkCompanyLink;

        /// <summary>
        /// The PDF button.
        /// </summary>
        private Torvolio.CyGUI.Controls.PdfChunkButton btnPDF;

        /// <summary>
        /// The drop mode label.
        /// </summary>
        private System.Windows.Forms.Label lblDropMode;

        /// <summary>
        /// The drop mode combo box.
        /// </summary>
        private System.Windows.Forms.ComboBox cboDropMode;

        /// <summary>
        /// The next button.
        /// </summary>
        private System.Windows.Forms.Button btnNext;

        /// <summary>
        /// The previous button.
        /// </summary>
        private System.Windows.Forms.Button btnPrevious;

        /// <summary>
        /// Container Elements.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// The file path.
        /// </summary>
        private string filePath;

        /// <summary>
        /// The information.
        /// </summary>
        private CygFileInfo info;

        /// <summary>
        /// The world extends.
        /// </summary>
        private Vector3 worldExtends;

        /// <summary>
        /// The component drop mode.
        /// </summary>
        private Torvolio.CyVisu.Public.DropMode dropMode;

        /// <summary>
        /// The component's default z.
        /// </summary>
        private double defaultZ;

        /// <summary>
        /// The item collection.
        /// </summary>
        private readonly List<CatalogListViewItem> itemCollection;

        /// <summary>
        /// The current item.
        /// </summary>
        private int currentItem;

        /// <summary>
        /// The current tree node.
        /// </summary>
        private TreeNode treeNode;

        #endregion Defines.

        #region Create / Destroy

        /// <summary>
        /// Initializes a new instance of the <see cref="InfoGroup" /> class.
        /// </summary>
        public InfoGroup()
            : base(DialogCreateFlags.DisableResizing | DialogCreateFlags.ApplyTORVOLIOSkin)
        {
            // This constructor loads no file and sets no navigation source, so the preview stays
            // empty until something else fills it.
            this.InitializeComponent();
            this.Icon = VersionResources.AppIcon;
            this.filePath = string.Empty;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InfoGroup" /> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="internalName">The internal name.</param>
        /// <param name="treeNode">The tree node.</param>
        public InfoGroup(string fileName, string internalName, TreeNode treeNode = null)
            : base(DialogCreateFlags.DisableResizing | DialogCreateFlags.ApplyTORVOLIOSkin)
        {
            // The tree-node constructor enables navigation only when a node is given; the Previous
            // and Next handlers and SetNavigationButtonsEnabled then walk its sibling nodes.
            this.InitializeComponent();
            if (treeNode != null)
            {
                this.treeNode = treeNode;
                this.SetNavigationButtonsEnabled();
            }

            // The file is loaded after the buttons are set; the baseline for change detection is
            // taken later, in OnInitDialog.
            this.ReadInfoData(fileName, internalName);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InfoGroup" /> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="internalName">The internal name.</param>
        /// <param name="itemCollection">The item collection.</param>
        public InfoGroup(string fileName, string internalName, List<CatalogListViewItem> itemCollection = null)
            : base(DialogCreateFlags.DisableResizing | DialogCreateFlags.ApplyTORVOLIOSkin)
        {
            // In this constructor a non-null item list takes the place of a tree node as the
            // navigation source.
            this.InitializeComponent();

            if (itemCollection != null)
            {
                this.itemCollection = itemCollection;
                // The index is the first entry that is a file with the same FileName. If none
                // matches, FindIndex returns -1, so Previous is disabled (-2 is below zero) and
                // Next checks entry 0.
                this.currentItem = this.itemCollection.FindIndex(e => !e.IsDir && e.FileName == fileName);
                this.SetNavigationButtonsEnabled();
            }

            this.ReadInfoData(fileName, internalName);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The components container may be null when no designer component was created,
                // hence the null-conditional call.
                this.components?.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion Create / Destroy

        #region Message Overrides

        /// <summary>
        /// Initialises the dialog.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="CyInitDialogEventArgs" /> instance containing the event data.</param>
        protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
        {
            base.OnInitDialog(sender, e);
            // The baseline is taken after the base initialisation, so it holds the values of the
            // freshly loaded object before any user edits.
            this.StoreInitialData();
        }

        /// <summary>
        /// Updates the dialog data.
        /// </summary>
        /// <param name="updateDialogData">if set to <c>true</c> [update dialog data].</param>
        /// <returns>The result.</returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Writing cboDropMode.SelectedItem below raises SelectedValueChanged, which calls back
            // into this method through OnDropModeChanged; this flag stops that nested call.
            if (this.updatingDialogData)
            {
                return UpdateDialogDataResult.None;
            }

            // With no loaded object there is nothing to read from or write to, so neither
            // direction runs.
            if (this.torvolioPreview.CurrentObject == null)
            {
                return UpdateDialogDataResult.NoData;
            }

            this.updatingDialogData = true;

            UpdateDialogDataResult result;
            try
            {
                if (updateDialogData)
                {
                    if (this.torvolioPreview.CurrentObject != null)
                    {
                        // With true, the control values are copied onto the scene object; with
                        // false, the object's values are copied into the controls.
                        this.torvolioPreview.CurrentObject.DropMode = (Torvolio.CyVisu.Public.DropMode)this.cboDropMode.SelectedItem;

                        if (this.torvolioPreview.CurrentObject != null && this.worldExtends != null)
                        {
                            // The editor shows default Z relative to half the object's height; the
                            // object stores it with that half added back. For example, a height of
                            // 2.0 and an editor value of 0.5 store 0.5 + 1.0 = 1.5.
                            this.torvolioPreview.CurrentObject.DefaultZ = this.numDefaultZ.Value + (0.5 * this.worldExtends.z);
                        }
                    }

                    result = UpdateDialogDataResult.DialogDataUpdated;
                }
                else
                {
                    if (this.torvolioPreview.CurrentObject != null)
                    {
                        this.cboDropMode.SelectedItem = this.torvolioPreview.CurrentObject.DropMode;
                        if (this.worldExtends != null)
                        {
                            // Reverse of the conversion above: a stored 1.5 with height 2.0 shows
                            // as 1.5 - 1.0 = 0.5.
                            this.numDefaultZ.Value = this.torvolioPreview.CurrentObject.DefaultZ - (0.5 * this.worldExtends.z);
                        }
                    }

                    result = UpdateDialogDataResult.ControlsUpdated;
                }

                // Default Z can be edited only while Flush is selected. The check runs in both
                // directions, so changing the combo box or loading an object updates it.
                this.numDefaultZ.Enabled = (Torvolio.CyVisu.Public.DropMode)this.cboDropMode.SelectedItem == Torvolio.CyVisu.Public.DropMode.Flush;
            }
            finally
            {
                // Resetting the flag in finally keeps later updates working even if a conversion
                // or property write throws.
                this.updatingDialogData = false;
            }

            return result;
        }

        /// <summary>
        /// Called when [finishing dialog].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="CyFinishDialogEventArgs" /> instance containing the event data.</param>
        protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            base.OnFinishingDialog(sender, e);

            // Closing with any other result returns before anything is saved, so unsaved edits are
            // discarded.
            if (e.Result != DialogResult.OK)
            {
                return;
            }

            // The current control values are pushed first, so the comparison below sees the user's
            // last edits.
            this.UpdateDialogData(true);
            // These defaults stay in use only when no object is loaded, and in that case the save
            // branch is skipped anyway.
            DropMode newDropMode = Torvolio.CyVisu.Public.DropMode.Snap;
            double newDefaultZ = 0.0;
            if (this.torvolioPreview.CurrentObject != null)
            {
                newDropMode = this.torvolioPreview.CurrentObject.DropMode;
                if (this.worldExtends != null)
                {
                    // Converted to the same relative-to-half-height form as the baseline in
                    // StoreInitialData, so the two numbers can be compared directly.
                    newDefaultZ = this.torvolioPreview.CurrentObject.DefaultZ - (0.5 * this.worldExtends.z);
                }
            }

            if (this.torvolioPreview.CurrentObject != null)
            {
                // A tolerant comparison of the Z values keeps rounding noise from the
                // add-then-subtract conversion from triggering a save. The file is written only
                // when drop mode or default Z differs from the baseline.
                if (!Util.NearEqual(this.defaultZ, newDefaultZ) || this.dropMode != newDropMode)
                {
                    // The object is written back to the path it was loaded from, which
                    // ReadInfoData stored in filePath.
                    this.torvolioPreview.SaveObject(this.torvolioPreview.CurrentObject, this.filePath);
                }
            }
        }

        #endregion Message Overrides

        #region Properties

        /// <summary>
        /// Gets or sets the index of the item.
        /// </summary>
        /// <value>The index of the item.</value>
        public int ItemIndex
        {
            get
            {
                // After navigation this is the index of the displayed entry in the item list. It
                // is meaningless when navigating by tree node.
                return this.currentItem;
            }

            set
            {
                // Setting the index does not reload the preview or update the navigation buttons.
                this.currentItem = value;
            }
        }

        #endregion Properties

        #region Windows Forms Designer generated code.

        /// <summary>
        /// Initializes the component.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InfoGroup));
            Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            this.pageView = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.pagePanel = new System.Windows.Forms.Panel();
            this.prvPanel = new System.Windows.Forms.Panel();
            this.torvolioPreview = new Torvolio.Preview.TorvolioPreview();
            this.pageDetails = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.grpData = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblDropMode = new System.Windows.Forms.Label();
            this.cboDropMode = new System.Windows.Forms.ComboBox();
            this.lblDefaultZ = new System.Windows.Forms.Label();
            this.numDefaultZ = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblPathValue = new Torvolio.CyGUI.Controls.PathLabel();
            this.lblPath = new System.Windows.Forms.Label();
            this.lblDepth = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
            this.btnPDF = new Torvolio.CyGUI.Controls.PdfChunkButton();
            this.lnkCompanyLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
            this.lnkProductLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
            this.lblCompanyLink = new System.Windows.Forms.Label();
            this.lblProductLink = new System.Windows.Forms.Label();
            this.lblCompanyValue = new System.Windows.Forms.Label();
            this.lblCompany = new System.Windows.Forms.Label();
            this.lblProductValue = new System.Windows.Forms.Label();
            this.lblProduct = new System.Windows.Forms.Label();
            this.tabPanel = new System.Windows.Forms.Panel();
            this.btnNext = new System.Windows.Forms.Button();
            this.btnPrevious = new System.Windows.Forms.Button();
            this.tabControl = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
            this.ultraTabSharedControlsPage = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
            this.pageView.SuspendLayout();
            this.pagePanel.SuspendLayout();
            this.prvPanel.SuspendLayout();
            this.pageDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpData)).BeginInit();
            this.grpData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numDefaultZ)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
            this.grpCommon.SuspendLayout();
            this.tabPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            this.SuspendLayout();
            // 
            // pageView
            // 
            this.pageView.Controls.Add(this.pagePanel);
            resources.ApplyResources(this.pageView, "pageView");
            this.pageView.Name = "pageView";
            // 
            // pagePanel
            // 
            this.pagePanel.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.pagePanel.Controls.Add(this.prvPanel);
            resources.ApplyResources(this.pagePanel, "pagePanel");
            this.pagePanel.Name = "pagePanel";
            // 
            // prvPanel
            // 
            this.prvPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.prvPanel.Controls.Add(this.torvolioPreview);
            resources.ApplyResources(this.prvPanel, "prvPanel");
            this.prvPanel.Name = "prvPanel";
            // 
            // torvolioPreview
            // 
            this.torvolioPreview.AllowTorvolioTransfer = false;
            this.torvolioPreview.AllowDrop = true;
            this.torvolioPreview.BackgroundBottomColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(127)))), 0);
            this.torvolioPreview.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.torvolioPreview.BackgroundHighColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))), 0);
            this.torvolioPreview.BackgroundLowColor = System.Drawing.Color.FromArgb(0, 102, 0, 0);
            this.torvolioPreview.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.Color;
            this.torvolioPreview.BackgroundTopColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))), 0);
            this.torvolioPreview.BackpicURL = "";
            this.torvolioPreview.CurrentObject = null;
            this.torvolioPreview.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Solid;
            resources.ApplyResources(this.torvolioPreview, "prvControl");
            this.torvolioPreview.DrawSnapGhost = true;
            this.torvolioPreview.FixedLineColor = System.Drawing.Color.Black;
            this.torvolioPreview.FixedLines = false;
            this.torvolioPreview.InternalLightsOn = true;
            this.torvolioPreview.MaterialBasePath = "";
            this.torvolioPreview.MeasurementFactor = 1D;
            this.torvolioPreview.MeasurementLabel = "m";
            this.torvolioPreview.MeasurementsVisible = true;
            this.torvolioPreview.MenuEnabled = true;
            this.torvolioPreview.Name = "prvControl";
            this.torvolioPreview.ObjectBasePath = "";
            this.torvolioPreview.ObjectsLightsOn = false;
            this.torvolioPreview.ObjectURL = "";
            this.torvolioPreview.Ortho = false;
            this.torvolioPreview.PhiPsiLocked = false;
            this.torvolioPreview.PickRadius = 7.5D;
            this.torvolioPreview.RayAntialias = Torvolio.Preview.AntialiasMode.Oversample_2_Times;
            this.torvolioPreview.ShowFaceNormals = false;
            this.torvolioPreview.ShowVertexNormals = false;
            this.torvolioPreview.SnapEditing = false;
            this.torvolioPreview.SnapEnabled = true;
            this.torvolioPreview.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.torvolioPreview.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.torvolioPreview.SnapPointRadius = 16;
            this.torvolioPreview.SnapPointsVisible = false;
            this.torvolioPreview.SnapPointTransparency = 0.25D;
            this.torvolioPreview.SnapRadius = 0.3D;
            this.torvolioPreview.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.SnapAll;
            this.torvolioPreview.TextureBasePath = "";
            this.torvolioPreview.UIEnabled = true;
            this.torvolioPreview.ViewLocked = false;
            this.torvolioPreview.Zoom = 100D;
            // 
            // pageDetails
            // 
            this.pageDetails.Controls.Add(this.grpData);
            this.pageDetails.Controls.Add(this.grpCommon);
            resources.ApplyResources(this.pageDetails, "pageDetails");
            this.pageDetails.Name = "pageDetails";
            this.pageDetails.Layout += new System.Windows.Forms.LayoutEventHandler(this.OnTabPageLayout);
            // 
            // grpData
            // 
            resources.ApplyResources(this.grpData, "grpData");
            this.grpData.BackColorInternal = System.Drawing.Color.Transparent;
            this.grpData.Controls.Add(this.lblDropMode);
            this.grpData.Controls.Add(this.cboDropMode);
            this.grpData.Controls.Add(this.lblDefaultZ);
            this.grpData.Controls.Add(this.numDefaultZ);
            this.grpData.Controls.Add(this.numDepth);
            this.grpData.Controls.Add(this.numHeight);
            this.grpData.Controls.Add(this.numWidth);
            this.grpData.Controls.Add(this.lblPathValue);
            this.grpData.Controls.Add(this.lblPath);
            this.grpData.Controls.Add(this.lblDepth);
            this.grpData.Controls.Add(this.lblHeight);
            this.grpData.Controls.Add(this.lblWidth);
            this.grpData.Name = "grpData";
            // 
            // lblDropMode
            // 
            resources.ApplyResources(this.lblDropMode, "lblDropMode");
            this.lblDropMode.Name = "lblDropMode";
            // 
            // cboDropMode
            // 
            this.cboDropMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDropMode.FormattingEnabled = true;
            resources.ApplyResources(this.cboDropMode, "cboDropMode");
            this.cboDropMode.Name = "cboDropMode";
            this.cboDropMode.SelectedValueChanged += new System.EventHandler(this.OnDropModeChanged);
            // 
            // lblDefaultZ
            // 
            resources.ApplyResources(this.lblDefaultZ, "lblDefaultZ");
            this.lblDefaultZ.BackColor = System.Drawing.Color.Transparent;
            this.lblDefaultZ.Name = "lblDefaultZ";
            // 
            // numDefaultZ
            // 
            this.numDefaultZ.BackColor = System.Drawing.Color.Transparent;
            this.numDefaultZ.LabelWidth = 24;
            resources.ApplyResources(this.numDefaultZ, "numDefaultZ");
            this.numDefaultZ.MaxValue = 1000D;
            this.numDefaultZ.MinValue = -1000D;
            this.numDefaultZ.Name = "numDefaultZ";
            this.numDefaultZ.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length1;
            // 
            // numDepth
            // 
            this.numDepth.BackColor = System.Drawing.Color.Transparent;
            this.numDepth.Editable = false;
            this.numDepth.LabelWidth = 24;
            resources.ApplyResources(this.numDepth, "numDepth");
            this.numDepth.Name = "numDepth";
            this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length1;
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.Editable = false;
            this.numHeight.LabelWidth = 24;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length1;
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.Editable = false;
            this.numWidth.LabelWidth = 24;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length1;
            // 
            // lblPathValue
            // 
            resources.ApplyResources(this.lblPathValue, "lblPathValue");
            this.lblPathValue.BackColor = System.Drawing.Color.Transparent;
            this.lblPathValue.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblPathValue.Name = "lblPathValue";
            // 
            // lblPath
            // 
            resources.ApplyResources(this.lblPath, "lblPath");
            this.lblPath.BackColor = System.Drawing.Color.Transparent;
            this.lblPath.Name = "lblPath";
            // 
            // lblDepth
            // 
            resources.ApplyResources(this.lblDepth, "lblDepth");
            this.lblDepth.BackColor = System.Drawing.Color.Transparent;
            this.lblDepth.Name = "lblDepth";
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.BackColor = System.Drawing.Color.Transparent;
            this.lblHeight.Name = "lblHeight";
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblWidth.Name = "lblWidth";
            // 
            // grpCommon
            // 
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.BackColorInternal = System.Drawing.Color.Transparent;
            this.grpCommon.Controls.Add(this.btnPDF);
            this.grpCommon.Controls.Add(this.lnkCompanyLink);
            this.grpCommon.Controls.Add(this.lnkProductLink);
            this.grpCommon.Controls.Add(this.lblCompanyLink);
            this.grpCommon.Controls.Add(this.lblProductLink);
            this.grpCommon.Controls.Add(this.lblCompanyValue);
            this.grpCommon.Controls.Add(this.lblCompany);
            this.grpCommon.Controls.Add(this.lblProductValue);
            this.grpCommon.Controls.Add(this.lblProduct);
            this.grpCommon.Name = "grpCommon";
            // 
            // btnPDF
            // 
            resources.ApplyResources(this.btnPDF, "btnPDF");
            this.btnPDF.Name = "btnPDF";
            // 
            // lnkCompanyLink
            // 
            resources.ApplyResources(this.lnkCompanyLink, "lnkCompanyLink");
            this.lnkCompanyLink.Name = "lnkCompanyLink";
            // 
            // lnkProductLink
            // 
            resources.ApplyResources(this.lnkProductLink, "lnkProductLink");
            this.lnkProductLink.Name = "lnkProductLink";
            // 
            // lblCompanyLink
            // 
            resources.ApplyResources(this.lblCompanyLink, "lblCompanyLink");
            this.lblCompanyLink.BackColor = System.Drawing.Color.Transparent;
            this.lblCompanyLink.Name = "lblCompanyLink";
            // 
            // lblProductLink
            // 
            resources.ApplyResources(this.lblProductLink, "lblProductLink");
            this.lblProductLink.BackColor = System.Drawing.Color.Transparent;
            this.lblProductLink.Name = "lblProductLink";
            // 
            // lblCompanyValue
            // 
            resources.ApplyResources(this.lblCompanyValue, "lblCompanyValue");
            this.lblCompanyValue.BackColor = System.Drawing.Color.Transparent;
            this.lblCompanyValue.Name = "lblCompanyValue";
            // 
            // lblCompany
            // 
            resources.ApplyResources(this.lblCompany, "lblCompany");
            this.lblCompany.BackColor = System.Drawing.Color.Transparent;
            this.lblCompany.Name = "lblCompany";
            // 
            // lblProductValue
            // 
            resources.ApplyResources(this.lblProductValue, "lblProductValue");
            this.lblProductValue.BackColor = System.Drawing.Color.Transparent;
            this.lblProductValue.Name = "lblProductValue";
            // 
            // lblProduct
            // 
            resources.ApplyResources(this.lblProduct, "lblProduct");
            this.lblProduct.BackColor = System.Drawing.Color.Transparent;
            this.lblProduct.Name = "lblProduct";
            // 
            // tabPanel
            // 
            this.tabPanel.Controls.Add(this.btnNext);
            this.tabPanel.Controls.Add(this.btnPrevious);
            this.tabPanel.Controls.Add(this.tabControl);
            resources.ApplyResources(this.tabPanel, "tabPanel");
            this.tabPanel.Name = "tabPanel";
            // 
            // btnNext
            // 
            resources.ApplyResources(this.btnNext, "btnNext");
            this.btnNext.Name = "btnNext";
            this.btnNext.UseVisualStyleBackColor = true;
            this.btnNext.Click += new System.EventHandler(this.OnNext);
            // 
            // btnPrevious
            // 
            resources.ApplyResources(this.btnPrevious, "btnPrevious");
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.UseVisualStyleBackColor = true;
            this.btnPrevious.Click += new System.EventHandler(this.OnPrevious);
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.ultraTabSharedControlsPage);
            this.tabControl.Controls.Add(this.pageView);
            this.tabControl.Controls.Add(this.pageDetails);
            resources.ApplyResources(this.tabControl, "tabControl");
            this.tabControl.Name = "tabControl";
            this.tabControl.SharedControlsPage = this.ultraTabSharedControlsPage;
            ultraTab1.TabPage = this.pageView;
            resources.ApplyResources(ultraTab1, "ultraTab1");
            ultraTab1.ForceApplyResources = "";
            ultraTab2.TabPage = this.pageDetails;
            resources.ApplyResources(ultraTab2, "ultraTab2");
            ultraTab2.ForceApplyResources = "";
            this.tabControl.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
            ultraTab1,
            ultraTab2});
            // 
            // ultraTabSharedControlsPage
            // 
            resources.ApplyResources(this.ultraTabSharedControlsPage, "ultraTabSharedControlsPage");
            this.ultraTabSharedControlsPage.Name = "ultraTabSharedControlsPage";
            // 
            // InfoGroup
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.tabPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            this.Name = "InfoGroup";
            this.Controls.SetChildIndex(this.tabPanel, 0);
            this.pageView.ResumeLayout(false);
            this.pagePanel.ResumeLayout(false);
            this.prvPanel.ResumeLayout(false);
            this.pageDetails.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpData)).EndInit();
            this.grpData.ResumeLayout(false);
            this.grpData.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numDefaultZ)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
            this.grpCommon.ResumeLayout(false);
            this.grpCommon.PerformLayout();
            this.tabPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion Windows Forms Designer generated code.

        #region Event handler

        /// <summary>
        /// Called when tab page layout changes
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="LayoutEventArgs" /> instance containing the event data.</param>
        private void OnTabPageLayout(object sender, LayoutEventArgs e)
        {
            // Only a change to a tab page's Bounds triggers a relayout; other layout passes on the
            // details page are ignored.
            if (e == null || !(e.AffectedControl is UltraTabPageControl) || e.AffectedProperty != "Bounds")
            {
                return;
            }

            this.LayoutTabs();
        }

        /// <summary>
        /// Handles the ValueChanged event of the DropMode control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void OnDropModeChanged(object sender, EventArgs e)
        {
            // A new combo box selection is written to the scene object at once, which also updates
            // whether the default Z editor is enabled.
            this.UpdateDialogData(true);
        }

        /// <summary>
        /// Called when the previous button is clicked.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void OnPrevious(object sender, EventArgs e)
        {
            // The save prompt runs before the index moves, so it refers to the file that is still
            // shown.
            this.CheckDataChange();

            if (this.itemCollection != null)
            {
                // The index moves back only onto a file entry at index 0 or higher. Otherwise it
                // stays put and the same entry is loaded again below.
                if (this.currentItem - 1 >= 0 && !this.itemCollection[this.currentItem - 1].IsDir)
                {
                    this.currentItem--;
                }
            }
            else
            {
                // When no item list is set, the tree node is assumed to be non-null; the Previous
                // button is enabled only when PrevNode exists.
                if (this.treeNode.PrevNode != null)
                {
                    this.treeNode = this.treeNode.PrevNode;
                }
            }

            // The file is reloaded even if the position did not change.
            this.LoadCurrentFile();
        }

        /// <summary>
        /// Called when the next button is clicked.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void OnNext(object sender, EventArgs e)
        {
            // As in OnPrevious, pending changes to the current file are handled before moving on.
            this.CheckDataChange();

            if (this.itemCollection != null)
            {
                // Mirror of OnPrevious: the highest valid index is Count - 1, and directory
                // entries block the move.
                if (this.currentItem + 1 <= this.itemCollection.Count - 1 && !this.itemCollection[this.currentItem + 1].IsDir)
                {
                    this.currentItem++;
                }
            }
            else
            {
                if (this.treeNode.NextNode != null)
                {
                    this.treeNode = this.treeNode.NextNode;
                }
            }

            this.LoadCurrentFile();
        }

        /// <summary>
        /// Check for data changes and update data.
        /// </summary>
        private void CheckDataChange()
        {
            // Uses the same comparison as OnFinishingDialog, but asks before saving. Choosing
            // Cancel only skips the save; the navigation still goes ahead and the edits are lost
            // when the next file loads.
            this.UpdateDialogData(true);
            if (this.torvolioPreview.CurrentObject != null)
            {
                DropMode newDropMode = Torvolio.CyVisu.Public.DropMode.Snap;
                // Both defaults are overwritten below, except that newDefaultZ stays 0.0 when
                // worldExtends is null.
                double newDefaultZ = 0.0;

                newDropMode = this.torvolioPreview.CurrentObject.DropMode;
                if (this.worldExtends != null)
                {
                    newDefaultZ = this.torvolioPreview.CurrentObject.DefaultZ - (0.5 * this.worldExtends.z);
                }

                if (!Util.NearEqual(this.defaultZ, newDefaultZ) || this.dropMode != newDropMode)
                {
                    // The prompt appears only when drop mode or default Z differs from the
                    // baseline taken when the file was loaded.
                    DialogResult res = MessageBox.Show("Möchten Sie das geänderte Objekt speichern?", "Achtung!", MessageBoxButtons.OKCancel, MessageBoxIcon.Question);
                    if (res == DialogResult.OK)
                    {
                        this.torvolioPreview.SaveObject(this.torvolioPreview.CurrentObject, this.filePath);
                    }
                }
            }
        }
        #endregion Event handler

        #region Methods
        /// <summary>
        /// Loads the file.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="internalName">The internal name.</param>
        private void ReadInfoData(string fileName, string internalName)
        {
            // combos and lists
            this.cboDropMode.DataSource = Enum.GetValues(typeof(Torvolio.CyVisu.Public.DropMode));

            // adjust dialog icon
            this.Icon = VersionResources.AppIcon;

            // The loader is found in the group-file registry by the file name's extension. If the
            // match is not an ObjectGroupLoader, the cast gives null and the preview stays empty.
            ObjectGroupLoader objectLoader = IOManager.IORegistry[CyFileType.Group].FindLoaderByExtension(fileName) as ObjectGroupLoader;
            PersistentObjectGroup pog = null;
            if (objectLoader != null)
            {
                pog = objectLoader.Load(fileName, true);
            }

            // The path is stored even if loading failed; both save paths write to it.
            this.filePath = fileName;

            // Clearing the scene first removes the previous file's object when navigating.
            this.torvolioPreview.ClearScene();
            if (pog != null)
            {
                this.torvolioPreview.Scene.AddObject(pog.SceneNode);
            }

            // The current object is null when nothing was loaded, and every later step that needs
            // an object checks for that.
            this.torvolioPreview.CurrentObject = pog?.SceneNode;
            if (this.torvolioPreview.CurrentObject != null)
            {
                // The object is locked against moving in the preview; only its drop mode and
                // default Z are edited here.
                this.torvolioPreview.CurrentObject.Moveable = false;
            }

            this.torvolioPreview.ShowAll();

            // Set product and company information.
            this.lblProductValue.Text = internalName;
            // Product name, product link and company start with fallback values (the passed name,
            // the preview's object URL, resource strings). An info chunk found below replaces
            // them.
            this.lnkProductLink.SetValues(this.torvolioPreview.ObjectURL, this.torvolioPreview.ObjectURL);
            this.lblCompanyValue.Text = ResourceHelper.GetString("strDefaultObjectCompany");
            this.lnkCompanyLink.SetValues(ResourceHelper.GetString("strDefaultObjectCompanyLink"), ResourceHelper.GetString("strDefaultObjectCompanyLinkText"));
            // Reset so a PDF chunk from the previously shown file does not stay attached to the
            // button.
            this.btnPDF.PdfChunk = null;
            if (this.torvolioPreview.CurrentObject != null)
            {
                this.worldExtends = this.torvolioPreview.CurrentObject.GetWorldExtends();
                // Z is treated as the vertical axis: x goes to width, z to height and y to depth.
                // The same z extent is used for the half-height offset of default Z.
                this.numWidth.Value = this.worldExtends.x;
                this.numHeight.Value = this.worldExtends.z;
                this.numDepth.Value = this.worldExtends.y;

                // Check for data.
                foreach (FileChunk fileChunk in this.torvolioPreview.CurrentObject.NonVisualChunks)
                {
                    // The chunk list is scanned to the end, so if a chunk type occurs more than
                    // once, the last one wins.
                    if (fileChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PDF)
                    {
                        this.btnPDF.PdfChunk = fileChunk;
                    }

                    if (fileChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
                    {
                        // If decoding returns null, the fallback labels set above stay in place.
                        this.info = CygFile.DecodeInfoChunk(fileChunk);

                        if (this.info != null)
                        {
                            this.lblProductValue.Text = this.info.Product;
                            this.lnkProductLink.SetValues(this.info.ProductLink, this.info.ProductLinkText);
                            this.lblCompanyValue.Text = this.info.Company;
                            this.lnkCompanyLink.SetValues(this.info.CompanyLink, this.info.CompanyLinkText);
                        }
                    }
                }
            }

            this.lblPathValue.Text = fileName;
            // The full path is also set as the tooltip, so it can be read when the label is too
            // narrow to show it.
            this.ToolTips.SetToolTip(this.lblPathValue, this.lblPathValue.Text);
        }

        /// <summary>
        /// Loads the current selected file.
        /// </summary>
        private void LoadCurrentFile()
        {
            // Runs before loading, using the index or node already moved by the Previous or Next
            // handler.
            this.SetNavigationButtonsEnabled();

            if (this.itemCollection != null)
            {
                // In list mode, the entry's FileName is the path and its Text is the fallback
                // product name.
                this.ReadInfoData(this.itemCollection[this.currentItem].FileName, this.itemCollection[this.currentItem].Text);
            }
            else
            {
                // In tree mode, the node's Tag must be a CatalogTreeNodeProduct; its assembly
                // drawing path is loaded with an empty fallback name, so the product label stays
                // empty unless the file has an info chunk.
                this.ReadInfoData(((CatalogTreeView.CatalogTreeNodeProduct)this.treeNode.Tag).AssemblyDrawingPath, string.Empty);
            }

            // A new baseline is taken for the newly loaded file; otherwise the next comparison
            // would use the previous file's values.
            this.StoreInitialData();
        }

        /// <summary>
        /// Stores the initial values of the current object and fills the controls.
        /// </summary>
        private void StoreInitialData()
        {
            // Without a loaded object, the baseline fields keep their previous values and the
            // controls are not refreshed.
            if (this.torvolioPreview.CurrentObject != null)
            {
                // Set initally data.
                this.dropMode = this.torvolioPreview.CurrentObject.DropMode;
                if (this.worldExtends != null)
                {
                    // The baseline is stored in the same relative-to-half-height form that
                    // CheckDataChange and OnFinishingDialog compute, so the values compare
                    // directly.
                    this.defaultZ = this.torvolioPreview.CurrentObject.DefaultZ - (0.5 * this.worldExtends.z);
                }

                // Load the addition data.
                this.UpdateDialogData(false);
            }
        }

        /// <summary>
        /// Sets the navigation buttons enabled depending on the current index.
        /// </summary>
        private void SetNavigationButtonsEnabled()
        {
            // Uses the same rules as the Previous and Next handlers, so a disabled button matches
            // a move that would not happen. For example, entries [directory, fileA, fileB] at
            // index 1 disable Previous and enable Next.
            if (this.itemCollection != null)
            {
                this.btnPrevious.Enabled = this.currentItem - 1 >= 0 && !this.itemCollection[this.currentItem - 1].IsDir;
                this.btnNext.Enabled = this.currentItem + 1 <= this.itemCollection.Count - 1 && !this.itemCollection[this.currentItem + 1].IsDir;
            }
            else
            {
                // In tree mode a button is enabled only when the matching sibling node exists.
                this.btnPrevious.Enabled = this.treeNode.PrevNode != null;
                this.btnNext.Enabled = this.treeNode.NextNode != null;
            }
        }

        /// <summary>
        /// Layout the tabs depending on the client area.
        /// </summary>
        private void LayoutTabs()
        {
            this.pageDetails.SuspendLayout();
            // The page's client area is shrunk by 8 pixels on every side; for example, 400x300
            // becomes a 384x284 area at (8,8).
            Rectangle rc = this.pageDetails.ClientRectangle;
            rc.Inflate(-8, -8);

            // The common group stretches to the inset width and keeps its own height.
            this.grpCommon.SetBounds(rc.Location.X, rc.Location.Y, rc.Size.Width, this.grpCommon.Size.Height);
            // Product value and product link end 8 pixels left of the PDF button, so the button's
            // position limits their width.
            this.lblProductValue.Width = this.btnPDF.Location.X - this.lblProductValue.Location.X - 8;
            this.lnkProductLink.Width = this.btnPDF.Location.X - this.lnkProductLink.Location.X - 8;
            // Company value and company link have no button beside them, so they reach to 8 pixels
            // short of the group's right edge.
            this.lblCompanyValue.Width = this.grpCommon.Width - this.lblCompanyValue.Location.X - 8;
            this.lnkCompanyLink.Width = this.grpCommon.Width - this.lnkCompanyLink.Location.X - 8;

            // The data group is placed 8 pixels below the common group; with the example above and
            // a common group 120 pixels high, it starts at y = 136.
            rc.Offset(0, this.grpCommon.Size.Height + 8);
            this.grpData.SetBounds(rc.Location.X, rc.Location.Y, rc.Size.Width, this.grpData.Size.Height);

            // The path label stretches to 8 pixels short of the data group's right edge.
            this.lblPathValue.Width = this.grpData.Width - this.lblPathValue.Location.X - 8;

            this.pageDetails.ResumeLayout();
        }
        #endregion Methods
    }
}
