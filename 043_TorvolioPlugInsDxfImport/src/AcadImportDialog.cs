/*
 * Shows a preview of the AutoCAD import data held in base.Data and lets the user pick layers,
 * blocks and import options. OnInitDialog fills in the file path and options, and relinks blocks
 * to the layer list. UpdateDialogData either rebuilds the preview from the data or pushes the
 * data's block and layer lists into the list boxes. View_Loaded builds the first preview and
 * caches the view's 2D map. Mouse and key events on the view are then forwarded to that cached
 * map. Selection changes and option changes all end in OnDialogChanged; option changes first
 * re-import the data.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath.Geo2D;
using Torvolio.PlugIns.DxfImport.Controls;

namespace Torvolio.PlugIns.DxfImport;

public class AcadImportDialog : CyDialog
{
    private GroupBox grpDimensions;

    private GroupBox grpPreview;

    private View2DControl view;

    private GroupBox grpCommon;

    private Label lblElementCountValue;

    private Label lblElementCount;

    private Label lblFile;

    private PathLabel lblFilePath;

    private Label lblWidth;

    private Label lblHeight;

    private ImportOptionsSelector importOptionsSelector;

    private NumericEditor numHeight;

    private NumericEditor numWidth;

    private TabControl tabControl;

    private TabPage tabPageLayer;

    private TabPage tabPageBlocks;

    private Button btnLayerInvert;

    private Button btnLayerNone;

    private Button btnLayerAll;

    private LayerSelectionListBox layerListBox;

    private Button btnBlocksInvert;

    private Button btnBlocksNone;

    private Button btnBlocksAll;

    private BlockSelectionListBox blockListBox;

    private IContainer components;

    /// <summary>
    /// Cached by View_Loaded and null until then, or for good if the view map is not a ViewMap2D,
    /// so the forwarding handlers use null checks.
    /// </summary>
    private ViewMap2D viewMap;

    public AcadImportDialog()
        : base(DialogCreateFlags.None)
    {
        // Must run before the subscriptions below, because it creates every control they attach
        // to.
        InitializeComponent();
        view.Loaded += View_Loaded;
        view.MouseWheel += View_MouseWheel;
        view.MouseMove += View_MouseMove;
        view.KeyUp += View_KeyUp;
        view.KeyDown += View_KeyDown;
        blockListBox.BlockSelectionChanged += base.OnDialogChanged;
        layerListBox.LayerSelectionChanged += base.OnDialogChanged;
        importOptionsSelector.ImportOptionsChanged += ImportOptionsSelector_ImportOptionsChanged;
        // Key presses on the dialog, the layer list box and the layer tab all re-fit the preview
        // to its contents.
        base.KeyDown += AcadImportDialog_fixZoomOnPress;
        base.KeyUp += AcadImportDialog_fixZoomOnPress;
        layerListBox.KeyUp += AcadImportDialog_fixZoomOnPress;
        tabPageLayer.KeyUp += AcadImportDialog_fixZoomOnPress;
    }

    private void AcadImportDialog_fixZoomOnPress(object sender, KeyEventArgs e)
    {
        // Looked up fresh from the document's first view manager instead of using the cached
        // viewMap, so this also works before View_Loaded has run.
        ViewMap2D viewMap2D = (view.Document.ViewManContainer[0].ViewMap as ViewMap2D);
        if (viewMap2D == null)
        {
            return;
        }

        viewMap2D.ZoomAll();
        viewMap2D.UpdateView(ViewUpdateReason.png, viewMap2D);
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }

        base.Dispose(disposing);
    }

    protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
    {
        AcadImportData acadImportData = base.Data as AcadImportData;
        if (acadImportData != null)
        {
            lblFilePath.Text = acadImportData.FileName;
            importOptionsSelector.ImportOptions = acadImportData.ImportOptions;
            // Done before base.OnInitDialog so the blocks already reference this dialog's layer
            // objects when the first data update runs.
            acadImportData.BlockList.RestoreReferences(acadImportData.LayerList);
        }

        base.OnInitDialog(sender, e);
    }

    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
        // Re-entry guard: a call made while an update is in progress returns NoChanges instead of
        // recursing.
        if (updatingDialogData)
        {
            return UpdateDialogDataResult.NoChanges;
        }

        AcadImportData acadImportData = base.Data as AcadImportData;
        if (acadImportData == null)
        {
            return UpdateDialogDataResult.Error;
        }

        // Set only after the null check, so the Error return never leaves the flag set.
        updatingDialogData = true;
        UpdateDialogDataResult result;
        // True rebuilds the preview from the data; false copies the data's block and layer lists
        // into the list boxes.
        if (updateDialogData)
        {
            Preview();
            result = UpdateDialogDataResult.DataChanged;
        }
        else
        {
            blockListBox.BlockSelection = acadImportData.BlockList;
            layerListBox.LayerSelection = acadImportData.LayerList;
            result = UpdateDialogDataResult.DialogChanged;
        }

        updatingDialogData = false;
        return result;
    }

    private void View_Loaded(object sender, EventArgs e)
    {
        Preview();
        // Unsubscribed so the automatic preview is built only on the first load; later previews
        // come from UpdateDialogData.
        view.Loaded -= View_Loaded;
        if (view.Document.ViewManContainer[0].ViewMap is ViewMap2D viewMap2D)
        {
            viewMap = viewMap2D;
        }
    }

    private void View_MouseWheel(object sender, MouseEventArgs e)
    {
        if (viewMap != null)
        {
            viewMap.OnMouseWheel(sender, e);
            // Redraws after the wheel has changed the zoom.
            viewMap.UpdateView(ViewUpdateReason.png, viewMap);
        }
    }

    private void View_KeyDown(object sender, KeyEventArgs e)
    {
        viewMap?.OnKeyDown(sender, e);
    }

    private void View_MouseMove(object sender, MouseEventArgs e)
    {
        viewMap?.OnMouseMove(sender, e);
    }

    private void View_KeyUp(object sender, KeyEventArgs e)
    {
        // Key releases go through ProcessDialogKey rather than a key-up handler, followed by a
        // redraw.
        viewMap?.ProcessDialogKey(e.KeyData);
        viewMap?.UpdateView(ViewUpdateReason.po, viewMap);
    }

    private void ImportOptionsSelector_ImportOptionsChanged(object sender, ImportOptionsChangedEventArgs e)
    {
        AcadImportData acadImportData = base.Data as AcadImportData;
        // Re-import happens first so the change notification already sees the new data.
        acadImportData?.ReImport(this);
        OnDialogChanged(this, e);
    }

    private void btnLayerAll_Click(object sender, EventArgs e)
    {
        layerListBox.SelectAll();
    }

    private void btnLayerNone_Click(object sender, EventArgs e)
    {
        layerListBox.SelectNone();
    }

    private void btnLayerInvert_Click(object sender, EventArgs e)
    {
        layerListBox.SelectionInvert();
    }

    private void btnBlocksAll_Click(object sender, EventArgs e)
    {
        blockListBox.SelectAll();
    }

    private void btnBlocksNone_Click(object sender, EventArgs e)
    {
        blockListBox.SelectNone();
    }

    private void btnBlocksInvert_Click(object sender, EventArgs e)
    {
        blockListBox.SelectionInvert();
    }

    private void Preview()
    {
        AcadImportData acadImportData = base.Data as AcadImportData;
        if (acadImportData == null)
        {
            return;
        }

        // Updates are held back while clearing and re-adding objects; the finally block re-enables
        // them even if CreateV2DObjectList throws.
        view.DisableUpdate();
        try
        {
            view.ClearView();
            V2DObjectList v2DObjectList = acadImportData.CreateV2DObjectList(hardCenterObjects: true);
            view.Add(v2DObjectList, false, false);
        }
        finally
        {
            // Painting is suppressed during EnableUpdate and ZoomAll, so the refit is drawn by one
            // Refresh.
            view.DisablePainting = true;
            view.EnableUpdate();
            view.ZoomAll();
            view.DisablePainting = false;
            view.Refresh();
        }

        // Shows selected over total entities, e.g. 12 selected of 40 gives "12/40".
        lblElementCountValue.Text = $"{acadImportData.SelectedEntityCount}/{acadImportData.EntityCount}";
        //updating extents
        BBox2 bBox = new BBox2();
        // Bounds start from an empty box filled from the block list and then passed to
        // HardCenteringBBox; the results go into read-only width and height editors.
        acadImportData.BlockList.AddBounds(bBox);
        acadImportData.HardCenteringBBox(bBox);
        numWidth.Value = bBox.Width;
        numHeight.Value = bBox.Height;
    }

    private void InitializeComponent()
    {
        ComponentResourceManager resources = new ComponentResourceManager(typeof(AcadImportDialog));
        grpDimensions = new GroupBox();
        numHeight = new NumericEditor();
        numWidth = new NumericEditor();
        lblHeight = new Label();
        lblWidth = new Label();
        grpPreview = new GroupBox();
        view = new View2DControl();
        grpCommon = new GroupBox();
        importOptionsSelector = new ImportOptionsSelector();
        lblElementCountValue = new Label();
        lblElementCount = new Label();
        lblFile = new Label();
        lblFilePath = new PathLabel();
        tabControl = new TabControl();
        tabPageLayer = new TabPage();
        btnLayerInvert = new Button();
        btnLayerNone = new Button();
        btnLayerAll = new Button();
        layerListBox = new LayerSelectionListBox();
        tabPageBlocks = new TabPage();
        btnBlocksInvert = new Button();
        btnBlocksNone = new Button();
        btnBlocksAll = new Button();
        blockListBox = new BlockSelectionListBox();
        grpDimensions.SuspendLayout();
        ((ISupportInitialize)numHeight).BeginInit();
        ((ISupportInitialize)numWidth).BeginInit();
        grpPreview.SuspendLayout();
        grpCommon.SuspendLayout();
        tabControl.SuspendLayout();
        tabPageLayer.SuspendLayout();
        tabPageBlocks.SuspendLayout();
        SuspendLayout();
        grpDimensions.Controls.Add(numHeight);
        grpDimensions.Controls.Add(numWidth);
        grpDimensions.Controls.Add(lblHeight);
        grpDimensions.Controls.Add(lblWidth);
        resources.ApplyResources(grpDimensions, "grpDimensions");
        grpDimensions.Name = "grpDimensions";
        grpDimensions.TabStop = false;
        numHeight.BackColor = System.Drawing.Color.Transparent;
        numHeight.Editable = false;
        numHeight.LabelWidth = 24;
        resources.ApplyResources(numHeight, "numHeight");
        numHeight.MaxValue = 2000000000.0;
        numHeight.Name = "numHeight";
        numHeight.Value = 1.0;
        numHeight.ValueType = NumericValueType.Size;
        numWidth.BackColor = System.Drawing.Color.Transparent;
        numWidth.Editable = false;
        numWidth.LabelWidth = 24;
        resources.ApplyResources(numWidth, "numWidth");
        numWidth.MaxValue = 2000000000.0;
        numWidth.Name = "numWidth";
        numWidth.Value = 1.0;
        numWidth.ValueType = NumericValueType.Size;
        resources.ApplyResources(lblHeight, "lblHeight");
        lblHeight.Name = "lblHeight";
        resources.ApplyResources(lblWidth, "lblWidth");
        lblWidth.Name = "lblWidth";
        grpPreview.Controls.Add(view);
        resources.ApplyResources(grpPreview, "grpPreview");
        grpPreview.Name = "grpPreview";
        grpPreview.TabStop = false;
        view.BackColor = System.Drawing.Color.White;
        view.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        resources.ApplyResources(view, "view2DControl");
        view.Name = "view2DControl";
        grpCommon.Controls.Add(importOptionsSelector);
        grpCommon.Controls.Add(lblElementCountValue);
        grpCommon.Controls.Add(lblElementCount);
        grpCommon.Controls.Add(lblFile);
        grpCommon.Controls.Add(lblFilePath);
        resources.ApplyResources(grpCommon, "grpCommon");
        grpCommon.Name = "grpCommon";
        grpCommon.TabStop = false;
        resources.ApplyResources(importOptionsSelector, "importOptionsSelector");
        importOptionsSelector.Name = "importOptionsSelector";
        resources.ApplyResources(lblElementCountValue, "lblElementCountValue");
        lblElementCountValue.Name = "lblElementCountValue";
        resources.ApplyResources(lblElementCount, "lblElementCount");
        lblElementCount.Name = "lblElementCount";
        resources.ApplyResources(lblFile, "lblFile");
        lblFile.Name = "lblFile";
        resources.ApplyResources(lblFilePath, "lblFilePath");
        lblFilePath.Name = "lblFilePath";
        tabControl.Controls.Add(tabPageLayer);
        tabControl.Controls.Add(tabPageBlocks);
        resources.ApplyResources(tabControl, "tabControl");
        tabControl.Name = "tabControl";
        tabControl.SelectedIndex = 0;
        tabPageLayer.Controls.Add(btnLayerInvert);
        tabPageLayer.Controls.Add(btnLayerNone);
        tabPageLayer.Controls.Add(btnLayerAll);
        tabPageLayer.Controls.Add(layerListBox);
        resources.ApplyResources(tabPageLayer, "tabPageLayer");
        tabPageLayer.Name = "tabPageLayer";
        tabPageLayer.UseVisualStyleBackColor = true;
        resources.ApplyResources(btnLayerInvert, "btnLayerInvert");
        btnLayerInvert.Name = "btnLayerInvert";
        btnLayerInvert.UseVisualStyleBackColor = true;
        btnLayerInvert.Click += btnLayerInvert_Click;
        resources.ApplyResources(btnLayerNone, "btnLayerNone");
        btnLayerNone.Name = "btnLayerNone";
        btnLayerNone.UseVisualStyleBackColor = true;
        btnLayerNone.Click += btnLayerNone_Click;
        resources.ApplyResources(btnLayerAll, "btnLayerAll");
        btnLayerAll.Name = "btnLayerAll";
        btnLayerAll.UseVisualStyleBackColor = true;
        btnLayerAll.Click += btnLayerAll_Click;
        layerListBox.CheckOnClick = true;
        layerListBox.FormattingEnabled = true;
        resources.ApplyResources(layerListBox, "layerListBox");
        layerListBox.Name = "layerListBox";
        tabPageBlocks.Controls.Add(btnBlocksInvert);
        tabPageBlocks.Controls.Add(btnBlocksNone);
        tabPageBlocks.Controls.Add(btnBlocksAll);
        tabPageBlocks.Controls.Add(blockListBox);
        resources.ApplyResources(tabPageBlocks, "tabPageBlocks");
        tabPageBlocks.Name = "tabPageBlocks";
        tabPageBlocks.UseVisualStyleBackColor = true;
        resources.ApplyResources(btnBlocksInvert, "btnBlocksInvert");
        btnBlocksInvert.Name = "btnBlocksInvert";
        btnBlocksInvert.UseVisualStyleBackColor = true;
        btnBlocksInvert.Click += btnBlocksInvert_Click;
        resources.ApplyResources(btnBlocksNone, "btnBlocksNone");
        btnBlocksNone.Name = "btnBlocksNone";
        btnBlocksNone.UseVisualStyleBackColor = true;
        btnBlocksNone.Click += btnBlocksNone_Click;
        resources.ApplyResources(btnBlocksAll, "btnBlocksAll");
        btnBlocksAll.Name = "btnBlocksAll";
        btnBlocksAll.UseVisualStyleBackColor = true;
        btnBlocksAll.Click += btnBlocksAll_Click;
        blockListBox.CheckOnClick = true;
        blockListBox.FormattingEnabled = true;
        resources.ApplyResources(blockListBox, "blockListBox");
        blockListBox.Name = "blockListBox";
        resources.ApplyResources(this, "$this");
        base.Controls.Add(tabControl);
        base.Controls.Add(grpCommon);
        base.Controls.Add(grpDimensions);
        base.Controls.Add(grpPreview);
        base.Name = "AcadImportDialog";
        base.Controls.SetChildIndex(grpPreview, 0);
        base.Controls.SetChildIndex(grpDimensions, 0);
        base.Controls.SetChildIndex(grpCommon, 0);
        base.Controls.SetChildIndex(tabControl, 0);
        grpDimensions.ResumeLayout(false);
        grpDimensions.PerformLayout();
        ((ISupportInitialize)numHeight).EndInit();
        ((ISupportInitialize)numWidth).EndInit();
        grpPreview.ResumeLayout(false);
        grpCommon.ResumeLayout(false);
        grpCommon.PerformLayout();
        tabControl.ResumeLayout(false);
        tabPageLayer.ResumeLayout(false);
        tabPageBlocks.ResumeLayout(false);
        ResumeLayout(false);
    }
}
