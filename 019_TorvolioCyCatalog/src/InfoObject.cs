/*
 * Loads one catalog object file into a 3D preview, fills a details tab with its size, product and
 * company data, links and any PDF, and lets the user edit its drop mode and default Z. Start loads
 * the object and measures its extents, InitData then snapshots the drop mode and Z, and
 * UpdateDialogData copies values between controls and the object. On OK, or before stepping to a
 * neighbouring object from a list of catalog items or from sibling tree nodes, the current values
 * are compared with the snapshot and the object is saved back to its file only if they differ. The
 * Z shown to the user is the stored DefaultZ minus half the object's z extent.
 */
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls.CatalogTreeView;

namespace Torvolio.CyCatalog
{
  /// <summary>
  /// Shows a catalog object with its preview and details.
  /// </summary>
  public class InfoObject : CyDialog
  {
    private System.Windows.Forms.Panel tabPanel;
    private Infragistics.Win.UltraWinTabControl.UltraTabControl tabControl;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl pageView;
    private Infragistics.Win.UltraWinTabControl.UltraTabPageControl pageDetails;
    private Infragistics.Win.Misc.UltraGroupBox grpCommon;
    private System.Windows.Forms.Panel pagePanel;
    private System.Windows.Forms.Panel prvPanel;
    private Torvolio.Preview.TorvolioPreview _preview;
    private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage;
    private System.Windows.Forms.Label lblProductValue;
    private System.Windows.Forms.Label lblProduct;
    private System.Windows.Forms.Label lblDepth;
    private System.Windows.Forms.Label lblHeight;
    private System.Windows.Forms.Label lblWidth;
    private System.Windows.Forms.Label lblPath;
    private Torvolio.CyGUI.Controls.PathLabel lblPathValue;
    private Torvolio.CyGUI.Controls.NumericEditor numWidth;
    private Torvolio.CyGUI.Controls.NumericEditor numHeight;
    private Torvolio.CyGUI.Controls.NumericEditor numDepth;
    private Infragistics.Win.Misc.UltraGroupBox grpData;
    private Torvolio.CyGUI.Controls.NumericEditor numDefaultZ;
    private System.Windows.Forms.Label lblDefaultZ;
    private System.Windows.Forms.Label lblCompanyLink;
    private System.Windows.Forms.Label lblProductLink;
    private System.Windows.Forms.Label lblCompanyValue;
    private System.Windows.Forms.Label lblCompany;
    private Torvolio.CyGUI.Controls.CyLinkLabel lnkProductLink;
    private Torvolio.CyGUI.Controls.CyLinkLabel lnkCompanyLink;
    private Torvolio.CyGUI.Controls.PdfChunkButton btnPDF;
    private System.Windows.Forms.Label lblDropMode;
    private System.Windows.Forms.ComboBox cboDropMode;
    private System.Windows.Forms.Button btnNext;
    private System.Windows.Forms.Button btnPrevious;
    private System.ComponentModel.IContainer components = null;

    /// <summary>
    /// File the loaded object came from; SaveObject writes changes back to this path.
    /// </summary>
    private string _fileName;
    private CygFileInfo _info;
    /// <summary>
    /// World extents measured in Start; half of z converts between the stored DefaultZ and the Z
    /// shown in numDefaultZ.
    /// </summary>
    private Vector3 _initial_size;
    /// <summary>
    /// Snapshot taken in InitData and compared against current values to decide whether a save is
    /// needed.
    /// </summary>
    private DropMode _initial_drop_mode;
    private double _initial_z_pos;
    /// <summary>
    /// Set only in list mode; when it is null the navigation code falls back to _treeNode, so
    /// exactly one of the two drives Previous/Next.
    /// </summary>
    private readonly List<CatalogListViewItem> _itemCollection;
    /// <summary>
    /// Position of the shown object in _itemCollection; FindIndex leaves -1 when no file item
    /// matches.
    /// </summary>
    private int _itemIndex;
    private TreeNode _treeNode;

    /// <summary>
    /// Loads no object, so the preview stays empty and UpdateDialogData returns Cancel.
    /// </summary>
    public InfoObject() : base(DialogCreateFlags.Default ^ DialogCreateFlags.ApplyResources)
    {
      InitializeComponent();
      this.Icon = VersionResources.AppIcon;
      _fileName = string.Empty;
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    public InfoObject(string fileName, string internalName, TreeNode treeNode = null) : base(DialogCreateFlags.Default ^ DialogCreateFlags.ApplyResources)
    {
      InitializeComponent();

      if (treeNode != null)
      {
        _treeNode = treeNode;
        // Buttons are set before Start because they depend only on the node's siblings, not on the
        // loaded object.
        UpdateButtons();
      }

      Start(fileName, internalName);
    }

    public InfoObject(string fileName, string internalName, List<CatalogListViewItem> itemCollection = null) : base(DialogCreateFlags.Default ^ DialogCreateFlags.ApplyResources)
    {
      InitializeComponent();

      if (itemCollection != null)
      {
        _itemCollection = itemCollection;
        // Picks the first non-directory item with the same file name. Example: items [dir, a, b]
        // with fileName b gives index 2; Previous is enabled because a is a file, Next is disabled
        // because 3 exceeds Count - 1 = 2.
        _itemIndex = _itemCollection.FindIndex(e => !e.IsDir && e.FileName == fileName);
        UpdateButtons();
      }

      Start(fileName, internalName);
    }

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        components?.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// The index of the current item in the item collection.
    /// </summary>
    public int ItemIndex
    {
      // Changing the index here does not reload the preview or refresh the buttons.
      set
      {
        _itemIndex = value;
      }
      get
      {
        return _itemIndex;
      }
    }

    #region Event handling

    /// <summary>
    /// Sizes the controls of the detail tab when the detail tab page changes its size.
    /// </summary>
    void pageDetails_Layout(object sender, LayoutEventArgs e)
    {
      // Reacts only when a tab page's own bounds change, not when its child controls lay out.
      if (e != null && e.AffectedControl is Infragistics.Win.UltraWinTabControl.UltraTabPageControl && e.AffectedProperty == "Bounds")
      {
        SizeDetailControls();
      }
    }

    /// <summary>
    /// cboDropMode_SelectedValueChanged handler.
    /// </summary>
    void cboDropMode_SelectedValueChanged(object sender, EventArgs e)
    {
      // When UpdateDialogData itself sets SelectedItem, its updatingDialogData guard makes this
      // nested call return at once.
      UpdateDialogData(true);
    }

    /// <summary>
    /// btnPrevious_Click handler.
    /// </summary>
    void btnPrevious_Click(object sender, EventArgs e)
    {
      if (_itemCollection != null)
      {
        // Steps only onto an existing file neighbour; otherwise the index stays and ChangeObject
        // reloads the same item.
        if ((_itemIndex - 1 >= 0) && (!_itemCollection[_itemIndex - 1].IsDir))
          _itemIndex--;
      }
      else
      {
        if (_treeNode.PrevNode != null)
          _treeNode = _treeNode.PrevNode;
      }

      // ChangeObject settles the old object and loads the new one; InitData must follow so the
      // snapshot belongs to the new object.
      ChangeObject();
      InitData();
    }

    /// <summary>
    /// btnNext_Click handler.
    /// </summary>
    void btnNext_Click(object sender, EventArgs e)
    {
      if (_itemCollection != null)
      {
        if ((_itemIndex + 1 <= _itemCollection.Count - 1) && (!_itemCollection[_itemIndex + 1].IsDir))
          _itemIndex++;
      }
      else
      {
        // Tree mode moves only between siblings of the current node.
        if (_treeNode.NextNode != null)
          _treeNode = _treeNode.NextNode;
      }

      ChangeObject();
      InitData();
    }

    #endregion

    #region Dialog implementation

    /// <summary>
    /// Initializes the dialog.
    /// </summary>
    protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
    {
      base.OnInitDialog(sender, e);
      
      // Start already ran in the constructor, so the object and its extents exist when the
      // snapshot is taken here.
      InitData();
    }

    /// <summary>
    /// Exchanges data between the dialog and its members.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      // Reentrancy guard: writing to controls below raises change events that call back into this
      // method.
      if (updatingDialogData)
        return UpdateDialogDataResult.None;

      // With no object there is nothing to exchange, so the caller gets Cancel.
      if (_preview.CurrentObject == null)
        return UpdateDialogDataResult.Cancel;

      updatingDialogData = true;

      UpdateDialogDataResult result;
      try
      {
        if (updateDialogData) // Control to member.
        {
          if (_preview.CurrentObject != null)
          {
            _preview.CurrentObject.DropMode = (DropMode)cboDropMode.SelectedItem;
            if ((_preview.CurrentObject != null) && (_initial_size != null))
              _preview.CurrentObject.DefaultZ = (numDefaultZ.Value + (0.5 * _initial_size.z));
          }

          result = UpdateDialogDataResult.OK;
        }
        else // Member to control.
        {
          if (_preview.CurrentObject != null)
          {
            cboDropMode.SelectedItem = _preview.CurrentObject.DropMode;
            if (_initial_size != null)
              numDefaultZ.Value = (_preview.CurrentObject.DefaultZ) - (0.5 * _initial_size.z);
          }

          result = UpdateDialogDataResult.Changed;
        }

        // Default Z is editable only in DM_CURSOR mode; this runs after either direction of the
        // exchange.
        numDefaultZ.Enabled = ((DropMode)cboDropMode.SelectedItem == DropMode.DM_CURSOR);
      }
      finally
      {
        // Clearing the guard in finally keeps later updates working even if a cast above throws.
        updatingDialogData = false;
      }

      return result;
    }

    /// <summary>
    /// Acepts or rejects new data in response to pressing Ok or Cancel button.
    /// </summary>
    protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
    {
      base.OnFinishingDialog(sender, e);

      if (e.Result == DialogResult.OK)
      {
        // Pulls the latest control values into the object first so the comparison sees unsaved
        // edits.
        UpdateDialogData(true);
        DropMode drop_mode = DropMode.DM_STICK;
        double z_pos = 0.0;
        if (_preview.CurrentObject != null)
        {
          drop_mode = _preview.CurrentObject.DropMode;
          if (_initial_size != null)
            z_pos = (_preview.CurrentObject.DefaultZ) - (0.5 * _initial_size.z);
        }

        if (_preview.CurrentObject != null)
        {
          // NearEqual absorbs floating-point noise; the file is written only when Z or drop mode
          // differ from the snapshot.
          if (!Util.NearEqual(_initial_z_pos, z_pos) || _initial_drop_mode != drop_mode)
            _preview.SaveObject(_preview.CurrentObject, _fileName);
        }
      }
    }
    #endregion

    #region Implementation helper

    /// <summary>
    /// Schaltet ein neues Objekt im Editor ein.
    /// </summary>
    private void ChangeObject()
    {
      // Same change test as on OK, but the user is asked first; Cancel skips the save without
      // stopping navigation, and Start then replaces the object.
      UpdateDialogData(true);

      if (_preview.CurrentObject != null)
      {
        double z_pos = 0.0;
        DropMode drop_mode = _preview.CurrentObject.DropMode;
        if (_initial_size != null)
          z_pos = (_preview.CurrentObject.DefaultZ) - (0.5 * _initial_size.z);
        if (!Util.NearEqual(_initial_z_pos, z_pos) || _initial_drop_mode != drop_mode)
        {
          DialogResult result = MessageBox.Show("Möchten Sie das geänderte Objekt speichern?", "Achtung!", MessageBoxButtons.OKCancel, MessageBoxIcon.Question);
          if (result == DialogResult.OK)
            _preview.SaveObject(_preview.CurrentObject, _fileName);
        }
      }

      // The click handler has already moved the index or node, so the buttons reflect the new
      // position.
      UpdateButtons();

      if (_itemCollection != null)
        Start(_itemCollection[_itemIndex].FileName, _itemCollection[_itemIndex].Text);
      else
        Start(((CatalogTreeNodeProduct)_treeNode.Tag).AssemblyDrawingPath, String.Empty);
    }

    /// <summary>
    /// Initialisiert die Eigenschaftsseite.
    /// </summary>
    private void InitData()
    {
      // Without an object the previous snapshot values stay in place.
      if (_preview.CurrentObject != null)
      {
        _initial_drop_mode = _preview.CurrentObject.DropMode;
        if (_initial_size != null)
          _initial_z_pos = (_preview.CurrentObject.DefaultZ) - (0.5 * _initial_size.z);
        UpdateDialogData(false);
      }
    }

    private void UpdateButtons()
    {
      if (_itemCollection != null)
      {
        // Same neighbour test as the click handlers, so a disabled button matches a click that
        // would not move.
        btnPrevious.Enabled = (_itemIndex - 1 >= 0) && (!_itemCollection[_itemIndex - 1].IsDir);
        btnNext.Enabled = (_itemIndex + 1 <= _itemCollection.Count - 1) && (!_itemCollection[_itemIndex + 1].IsDir);
      }
      else
      {
        btnPrevious.Enabled = (_treeNode.PrevNode != null);
        btnNext.Enabled = (_treeNode.NextNode != null);
      }
    }

    /// <summary>
    /// Starts preview.
    /// </summary>
    private void Start(string fileName, string internalName)
    {
      // Rebinding on every load refills the combo with all DropMode values.
      cboDropMode.DataSource = Enum.GetValues(typeof(DropMode));

      this.Icon = VersionResources.AppIcon;
      _fileName = fileName;

      // Clearing first keeps only one object in the scene.
      _preview.ClearScene();
      _preview.CurrentObject = _preview.AddObject(fileName);

      if (_preview.CurrentObject != null)
      {
        _preview.CurrentObject.Moveable = false;
      }

      _preview.ShowAll();

      // Defaults from the preview and from resources are shown first and replaced below when an
      // info chunk is found.
      lblProductValue.Text = internalName;
      lnkProductLink.SetValues(_preview.ObjectURL, _preview.ObjectURL);
      lblCompanyValue.Text = ResourceHelper.GetString("strDefaultObjectCompany");
      lnkCompanyLink.SetValues(ResourceHelper.GetString("strDefaultObjectCompanyLink"),
        ResourceHelper.GetString("strDefaultObjectCompanyLinkText"));

      // Reset so a PDF from the previous object does not stay attached.
      btnPDF.PdfChunk = null;

      if (_preview.CurrentObject != null)
      {
        // Extents map x to width, z to height and y to depth.
        _initial_size = _preview.CurrentObject.GetWorldExtends();
        numWidth.Value = _initial_size.x;
        numHeight.Value = _initial_size.z;
        numDepth.Value = _initial_size.y;
        // If several chunks share an ID, the last one processed wins.
        foreach (var chunk in _preview.CurrentObject.NonVisualChunks)
        {
          if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PDF)
          {
            btnPDF.PdfChunk = chunk;
          }
          if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
          {
            _info = CygFile.DecodeInfoChunk(chunk);
            if (_info != null)
            {
              lblProductValue.Text = _info.Product;
              lnkProductLink.SetValues(_info.ProductLink, _info.ProductLinkText);
              lblCompanyValue.Text = _info.Company;
              lnkCompanyLink.SetValues(_info.CompanyLink, _info.CompanyLinkText);
            }
          }
        }
      }

      lblPathValue.Text = fileName;
      ToolTips.SetToolTip(lblPathValue, lblPathValue.Text);
    }
    #endregion

    /// <summary>
    /// Sets new controls bounds when tab changes.
    /// </summary>
    private void SizeDetailControls()
    {
      // Suspend layout positioning until complete page has been arranged.
      pageDetails.SuspendLayout();

      // Shrinking by 8 on each side leaves a margin; a 400x300 client area becomes a 384x284
      // rectangle at (8, 8).
      Rectangle rc = pageDetails.ClientRectangle;
      rc.Inflate(-8, -8);

      // Position frame 'Common'.
      grpCommon.SetBounds(rc.Location.X, rc.Location.Y, rc.Size.Width, grpCommon.Size.Height);

      // Size all labels.
      lblProductValue.Width = btnPDF.Location.X - lblProductValue.Location.X - 8;
      // Value and link widths stop 8 pixels before the PDF button or the group's right edge.
      lnkProductLink.Width = btnPDF.Location.X - lnkProductLink.Location.X - 8;
      lblCompanyValue.Width = grpCommon.Width - lblCompanyValue.Location.X - 8;
      lnkCompanyLink.Width = grpCommon.Width - lnkCompanyLink.Location.X - 8;

      // Position frame 'Data'.
      rc.Offset(0, grpCommon.Size.Height + 8);
      // Moved down by the Common group's height plus an 8-pixel gap; group heights keep their
      // designer values and only position and width change.
      grpData.SetBounds(rc.Location.X, rc.Location.Y, rc.Size.Width, grpData.Size.Height);

      // Size all labels.
      lblPathValue.Width = grpData.Width - lblPathValue.Location.X - 8;

      // Resume layout.
      pageDetails.ResumeLayout();
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Most sizes, positions and texts come from resource entries; the preview's resource key and
    /// Name are prvControl, not its field name.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InfoObject));
      Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
      Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
      this.pageView = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
      this.pagePanel = new System.Windows.Forms.Panel();
      this.prvPanel = new System.Windows.Forms.Panel();
      this._preview = new Torvolio.Preview.TorvolioPreview();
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
      this.prvPanel.Controls.Add(this._preview);
      resources.ApplyResources(this.prvPanel, "prvPanel");
      this.prvPanel.Name = "prvPanel";
      // 
      // prvControl
      // 
      this._preview.AllowTorvolioTransfer = false;
      this._preview.AllowDrop = true;
      this._preview.BackgroundBottomColor = System.Drawing.Color.FromArgb(127, 255, 127, 0);
      this._preview.BackgroundColor = System.Drawing.Color.FromArgb(255, 255, 255);
      this._preview.BackgroundHighColor = System.Drawing.Color.FromArgb(127, 127, 255, 0);
      this._preview.BackgroundLowColor = System.Drawing.Color.FromArgb(0, 102, 0, 0);
      this._preview.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.Color;
      this._preview.BackgroundTopColor = System.Drawing.Color.FromArgb(0, 0, 102, 0);
      this._preview.BackpicURL = "";
      this._preview.CurrentObject = null;
      this._preview.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Textured;
      resources.ApplyResources(this._preview, "prvControl");
      this._preview.DrawSnapGhost = true;
      this._preview.FixedLineColor = System.Drawing.Color.Black;
      this._preview.FixedLines = false;
      this._preview.InternalLightsOn = true;
      this._preview.MaterialBasePath = "";
      this._preview.MeasurementFactor = 1D;
      this._preview.MeasurementLabel = "m";
      this._preview.MeasurementsVisible = true;
      this._preview.MenuEnabled = true;
      this._preview.Name = "prvControl";
      this._preview.ObjectBasePath = "";
      this._preview.ObjectsLightsOn = false;
      this._preview.ObjectURL = "";
      this._preview.Ortho = false;
      this._preview.PhiPsiLocked = false;
      this._preview.PickRadius = 7.5D;
      this._preview.RayAntialias = Torvolio.Preview.AntialiasMode.Normal;
      this._preview.ShowFaceNormals = false;
      this._preview.ShowVertexNormals = false;
      this._preview.SnapEditing = false;
      this._preview.SnapEnabled = true;
      this._preview.SnapPointColor = System.Drawing.Color.FromArgb(127, 0, 0, 0);
      this._preview.SnapPointHighlightColor = System.Drawing.Color.FromArgb(255, 0, 0);
      this._preview.SnapPointRadius = 16;
      this._preview.SnapPointsVisible = false;
      this._preview.SnapPointTransparency = 0.25D;
      this._preview.SnapRadius = 0.3D;
      this._preview.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.All;
      this._preview.TextureBasePath = "";
      this._preview.UIEnabled = true;
      this._preview.ViewLocked = false;
      this._preview.Zoom = 100D;
      // 
      // pageDetails
      // 
      this.pageDetails.Controls.Add(this.grpData);
      this.pageDetails.Controls.Add(this.grpCommon);
      resources.ApplyResources(this.pageDetails, "pageDetails");
      this.pageDetails.Name = "pageDetails";
      this.pageDetails.Layout += new System.Windows.Forms.LayoutEventHandler(this.pageDetails_Layout);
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
      this.cboDropMode.SelectedValueChanged += new System.EventHandler(this.cboDropMode_SelectedValueChanged);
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
      this.numDefaultZ.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // numDepth
      // 
      this.numDepth.BackColor = System.Drawing.Color.Transparent;
      this.numDepth.Editable = false;
      this.numDepth.LabelWidth = 24;
      resources.ApplyResources(this.numDepth, "numDepth");
      this.numDepth.Name = "numDepth";
      this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // numHeight
      // 
      this.numHeight.BackColor = System.Drawing.Color.Transparent;
      this.numHeight.Editable = false;
      this.numHeight.LabelWidth = 24;
      resources.ApplyResources(this.numHeight, "numHeight");
      this.numHeight.Name = "numHeight";
      this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
      // 
      // numWidth
      // 
      this.numWidth.BackColor = System.Drawing.Color.Transparent;
      this.numWidth.Editable = false;
      this.numWidth.LabelWidth = 24;
      resources.ApplyResources(this.numWidth, "numWidth");
      this.numWidth.Name = "numWidth";
      this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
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
      this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
      // 
      // btnPrevious
      // 
      resources.ApplyResources(this.btnPrevious, "btnPrevious");
      this.btnPrevious.Name = "btnPrevious";
      this.btnPrevious.UseVisualStyleBackColor = true;
      this.btnPrevious.Click += new System.EventHandler(this.btnPrevious_Click);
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
      // InfoObject
      // 
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.tabPanel);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
      this.Name = "InfoObject";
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

    #endregion
  }
}
