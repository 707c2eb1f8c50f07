/*
 * Shows a DXF file in an Eyeshot preview so the user can choose which layers to keep and a scale
 * factor, then loads the drawing into the host view on OK. When the form loads, LoadFile runs the
 * reader, fills the design and lists every layer as a checked item keyed by its 1-based position.
 * Check changes and the three bulk buttons all rebuild layer visibility from the checked items,
 * refit the view and call UpdateDimensions. The layerEventsEnabled flag silences the per-item
 * handler while lists are changed in bulk. After the form closes, V2dObjects returns the imported
 * objects, or null if OK never created an importer.
 */
namespace MelviZa.Dxf.Forms {
    using A;
    using FenviVan.MelvaTix;
    using FenviVan.MelvaTix.Tools;
    using Torvolio.CyCore;
    using Torvolio.CyGUI;
    using Torvolio.PrilaZo;
    using devDept.Eyeshot;
    using devDept.Eyeshot.Control;
    using devDept.Eyeshot.Entities;
    using devDept.Eyeshot.Translators;
    using devDept.Geometry;
    using devDept.Graphics;
    using Infragistics.Win;
    using Infragistics.Win.Misc;
    using Infragistics.Win.UltraWinListView;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;

    public class ImportDlg3 : Form {
        /// <summary>
        /// Supplies the file contents. LoadFile reads it when the form loads, not when the form is
        /// constructed.
        /// </summary>
        private ReadFileAsync fileReader;
        /// <summary>
        /// Created only by the OK click. It stays null on Cancel and backs V2dObjects.
        /// </summary>
        private DxfDrawing importer;
        /// <summary>
        /// Rebuilt on every UpdateDimensions call. Its entity-type counts drive the protocol button
        /// and dialog.
        /// </summary>
        private DxfDrawing previewImporter;
        private IView view;
        /// <summary>
        /// Multiplier from scaleBox. It changes the dimension labels and is passed to the final
        /// importer.
        /// </summary>
        private double scale;
        private string fileName;
        /// <summary>
        /// While false, layersListView_ItemCheckStateChanged does nothing, so bulk check changes
        /// cause no per-item redraws.
        /// </summary>
        private bool layerEventsEnabled;
        private IContainer components;
        private UltraButton okButton;
        private UltraButton cancelButton;
        private Design design;
        private SplitContainer splitContainer;
        private UltraGroupBox previewGroupBox;
        private UltraGroupBox layersGroupBox;
        private UltraListView layersListView;
        private UltraButton invertButton;
        private UltraButton uncheckAllButton;
        private UltraButton checkAllButton;
        private UltraGroupBox dimensionsGroupBox;
        private BatiNumericBox scaleBox;
        private UltraLabel scaleLabel;
        private UltraLabel heightCaptionLabel;
        private UltraLabel widthCaptionLabel;
        private UltraLabel widthLabel;
        private UltraLabel heightLabel;
        private UltraButton protocolButton;

        // Methods
        public ImportDlg3()
        {
            this.scale = 1.0;
            this.fileName = string.Empty;
            this.layerEventsEnabled = true;
            this.InitializeComponent();
        }

        /// <summary>
        /// Chaining to the parameterless constructor builds all controls before the reader, view
        /// and file name are stored.
        /// </summary>
        public ImportDlg3(ReadFileAsync reader, IView view, string filename) : this()
        {
            this.scale = 1.0;
            this.fileName = string.Empty;
            this.layerEventsEnabled = true;
            this.fileReader = reader;
            this.view = view;
            this.fileName = filename;
        }

        private void cancelButton_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// The button's DialogResult is OK. Close and Dispose run in the finally block even if
        /// building or loading the importer throws, and the exception is only logged. If the
        /// constructor throws, importer stays null and V2dObjects returns null.
        /// </summary>
        private void okButton_Click(object sender, EventArgs e)
        {
            try
            {
                // Uses the scale in effect at this moment and the preview design, whose layer
                // visibility reflects the user's checks.
                this.importer = new DxfDrawing(this.view, this.scale, this.design, this.fileName);
                this.importer.Load(false);
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception.StackTrace, LoggingType.Error);
            }
            finally
            {
                base.Close();
                this.Dispose(true);
            }
        }

        private void ImportDlg3_Load(object sender, EventArgs e)
        {
            this.LoadFile();
        }

        private void LoadFile()
        {
            // Events stay off while items are added and checked, so the handler never sees a
            // half-built list. Any exception is swallowed, and the finally block turns events back
            // on.
            this.layerEventsEnabled = false;
            try
            {
                this.fileReader.DoWork();
                // Clearing first keeps a second load from stacking entities on top of the earlier
                // ones.
                this.design.Clear();
                this.fileReader.AddTo(this.design, null);
                // The entities from Explode are recoloured with DxfDrawing.GetEntityColor and then
                // appended to the design.
                Entity[] entities = this.design.Entities.Explode(false, false);
                foreach (Entity entity in entities)
                {
                    entity.Color = DxfDrawing.GetEntityColor(entity);
                }
                this.design.Entities.AddRange(entities);
                this.design.SetView(viewType.Trimetric);
                this.design.ZoomFit();
                this.design.Invalidate();
                this.layersListView.View = UltraListViewStyle.List;
                this.layersListView.ViewSettingsList.CheckBoxStyle = CheckBoxStyle.CheckBox;
                this.layersListView.Items.Clear();
                // Keys start at 1 and follow the order of design.Layers. The check handlers
                // subtract 1 to get back to the layer index. For example, key "3" maps to
                // Layers[2].
                int index = 1;
                foreach (devDept.Eyeshot.Layer layer in this.design.Layers)
                {
                    // A layer with a null or empty name is shown with a localized placeholder
                    // text.
                    string layerName = !string.IsNullOrEmpty(layer.Name) ? layer.Name : FX.L(8986);
                    UltraListViewItem item = this.layersListView.Items.Add(index.ToString(), layerName);
                    index++;
                }
                // Every layer starts checked. Because events are off, this changes no layer
                // visibility.
                foreach (UltraListViewItem listItem in this.layersListView.Items)
                {
                    listItem.CheckState = CheckState.Checked;
                }
                this.UpdateDimensions();
            }
            catch (Exception)
            {
            }
            finally
            {
                this.layerEventsEnabled = true;
            }
        }

        /// <summary>
        /// Builds a 2D box from the BoxMin and BoxMax of entities on the layers returned by
        /// DxfDrawing.GetLayerNames. It writes the scaled width and height to the labels, then
        /// rebuilds the preview importer.
        /// </summary>
        private void UpdateDimensions()
        {
            Torvolio.CyMath.Geo2D.BBox2 bounds = new Torvolio.CyMath.Geo2D.BBox2();
            List<string> layerNames = DxfDrawing.GetLayerNames(this.design);
            for (int i = 0; i < this.design.Entities.Count<Entity>(); i++)
            {
                Entity entity = this.design.Entities[i];
                if (entity != null)
                {
                    if (!layerNames.Contains(entity.LayerName))
                    {
                        continue;
                    }
                    bounds.min.x = Math.Min(bounds.min.x, entity.BoxMin.X);
                    bounds.min.y = Math.Min(bounds.min.y, entity.BoxMin.Y);
                    bounds.max.x = Math.Max(bounds.max.x, entity.BoxMax.X);
                    bounds.max.y = Math.Max(bounds.max.y, entity.BoxMax.Y);
                }
            }
            // Scale times unit factor. For example, with scale 2, a unit scale of 10 and a box
            // width of 12.345, the width label shows 246.9 plus the suffix text.
            double factor = this.scale * DxfDrawing.GetUnitScale(this.design);
            this.widthLabel.Text = Math.Round((double) (bounds.Width * factor), 2).ToString() + FX.L(8999);
            this.heightLabel.Text = Math.Round((double) (bounds.Height * factor), 2).ToString() + FX.L(8999);
            // Has no view and no file name. It loads from the current design at scale 1, only to
            // gather entity-type counts.
            this.previewImporter = new DxfDrawing(null, 1.0, this.design, null);
            this.previewImporter.Load(false);
            // The protocol button is enabled only when the preview found at least one entity type.
            this.protocolButton.Enabled = this.previewImporter.entityTypeCounts.Count > 0;
        }

        private void layersListView_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Hides every layer, then shows each layer whose item is checked. It then refits, redraws
        /// and recomputes dimensions. The flag keeps it idle during LoadFile and bulk button
        /// changes.
        /// </summary>
        private void layersListView_ItemCheckStateChanged(object sender, ItemCheckStateChangedEventArgs e)
        {
            if (this.layerEventsEnabled)
            {
                UltraListViewCheckedItemsCollection checkedItems = this.layersListView.CheckedItems;
                foreach (devDept.Eyeshot.Layer layer in this.design.Layers)
                {
                    layer.Visible = false;
                }
                foreach (UltraListViewItem current in checkedItems)
                {
                    if (current.CheckState == CheckState.Checked)
                    {
                        int index = Convert.ToInt32(current.Key) - 1;
                        this.design.Layers[index].Visible = true;
                    }
                }
                this.design.ZoomFit();
                this.design.Invalidate();
                this.UpdateDimensions();
            }
        }

        /// <summary>
        /// Does the same work as the check handler but takes no notice of layerEventsEnabled. The
        /// bulk buttons call it once after changing all items.
        /// </summary>
        private void ApplyLayerVisibility()
        {
            UltraListViewCheckedItemsCollection checkedItems = this.layersListView.CheckedItems;
            foreach (devDept.Eyeshot.Layer layer in this.design.Layers)
            {
                layer.Visible = false;
            }
            foreach (UltraListViewItem current in checkedItems)
            {
                if (current.CheckState == CheckState.Checked)
                {
                    int index = Convert.ToInt32(current.Key) - 1;
                    this.design.Layers[index].Visible = true;
                }
            }
            this.design.ZoomFit();
            this.design.Invalidate();
            this.UpdateDimensions();
        }

        /// <summary>
        /// Events are turned off so each item change does not run a full visibility and dimension
        /// pass. One ApplyLayerVisibility call follows the loop, and errors are swallowed.
        /// </summary>
        private void checkAllButton_Click(object sender, EventArgs e)
        {
            this.layerEventsEnabled = false;
            try
            {
                foreach (UltraListViewItem current in this.layersListView.Items)
                {
                    if (current.CheckState != CheckState.Checked)
                    {
                        current.CheckState = CheckState.Checked;
                    }
                }
                this.ApplyLayerVisibility();
            }
            catch
            {
            }
            finally
            {
                this.layerEventsEnabled = true;
            }
        }

        /// <summary>
        /// Works like Check All but unchecks items. This leaves every layer hidden before the refit
        /// and dimension update.
        /// </summary>
        private void uncheckAllButton_Click(object sender, EventArgs e)
        {
            this.layerEventsEnabled = false;
            try
            {
                foreach (UltraListViewItem current in this.layersListView.Items)
                {
                    if (current.CheckState == CheckState.Checked)
                    {
                        current.CheckState = CheckState.Unchecked;
                    }
                }
                this.ApplyLayerVisibility();
            }
            catch
            {
            }
            finally
            {
                this.layerEventsEnabled = true;
            }
        }

        private void invertButton_Click(object sender, EventArgs e)
        {
            this.layerEventsEnabled = false;
            try
            {
                // States are saved first and then flipped. For example, checked/unchecked/checked
                // becomes unchecked/checked/unchecked.
                bool[] checkedStates = new bool[this.layersListView.Items.Count];
                for (int i = 0; i < this.layersListView.Items.Count; i++)
                {
                    checkedStates[i] = this.layersListView.Items[i].CheckState == CheckState.Checked;
                }
                for (int j = 0; j < this.layersListView.Items.Count; j++)
                {
                    this.layersListView.Items[j].CheckState = checkedStates[j] ? CheckState.Unchecked : CheckState.Checked;
                }
                this.ApplyLayerVisibility();
            }
            catch
            {
            }
            finally
            {
                this.layerEventsEnabled = true;
            }
        }

        /// <summary>
        /// scaleBox allows values from -9999 to 9999 with 6 decimals. Until OK is pressed, a new
        /// value only changes the dimension labels and the preview counts.
        /// </summary>
        private void scaleBox_ValueChanged(object sender, EventArgs e)
        {
            this.scale = this.scaleBox.Value;
            this.UpdateDimensions();
        }

        /// <summary>
        /// Shows the statistics from the last preview load. The dialog result is not used.
        /// </summary>
        private void protocolButton_Click(object sender, EventArgs e)
        {
            ImportProtocolcs dialog = new ImportProtocolcs();
            dialog.WriteStatistics(new MelviZa.Dxf.Translators.DxfImportProtocol(this.previewImporter.entityTypeCounts));
            DialogResult result = dialog.ShowDialog();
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
        /// Sets up the Eyeshot viewport, its camera, toolbar and navigation, and lays out the
        /// controls. It also attaches the handlers, including the Load handler that starts
        /// LoadFile.
        /// </summary>
        private void InitializeComponent()
        {
            CancelToolBarButton button = new CancelToolBarButton(FX.L(5279), devDept.Eyeshot.Control.ToolBarButton.styleType.ToggleButton, true, true);
            devDept.Eyeshot.Control.ProgressBar progressBar = new devDept.Eyeshot.Control.ProgressBar(devDept.Eyeshot.Control.ProgressBar.styleType.Circular, 0, FX.L(5292), Color.Black, Color.Transparent, Color.Green, 1.0, true, button, false, 0.10000000000000001, 0.33300000000000002, true);
            DisplayModeSettingsRendered rendered = new DisplayModeSettingsRendered(true, edgeColorMethodType.SingleColor, Color.Black, 1f, 2f, silhouettesDrawingType.LastFrame, false, shadowType.Realistic, null, false, false, 0.3f, realisticShadowQualityType.High);
            BackgroundSettings background = new BackgroundSettings(backgroundStyleType.LinearGradient, Color.DeepSkyBlue, Color.DodgerBlue, Color.White, 0.75, null, colorThemeType.Auto, 0.33000000000000002);
            Camera camera = new Camera(new Point3D(-4.53740303251078E-16, 2.0434646606445313, 47.596564948558807), 97.2579046487808, new Quaternion(0.49999999999999989, 0.5, 0.5, 0.50000000000000011), projectionType.Perspective, 40.0, 4.1764104725263763, false, 0.001);
            MagnifyingGlassToolBarButton button2 = new MagnifyingGlassToolBarButton(FX.L(5310), devDept.Eyeshot.Control.ToolBarButton.styleType.ToggleButton, true, true);
            ZoomWindowToolBarButton button3 = new ZoomWindowToolBarButton(FX.L(5343), devDept.Eyeshot.Control.ToolBarButton.styleType.ToggleButton, true, true);
            ZoomToolBarButton button4 = new ZoomToolBarButton(FX.L(5366), devDept.Eyeshot.Control.ToolBarButton.styleType.ToggleButton, true, true);
            PanToolBarButton button5 = new PanToolBarButton(FX.L(5375), devDept.Eyeshot.Control.ToolBarButton.styleType.ToggleButton, true, true);
            ZoomFitToolBarButton button6 = new ZoomFitToolBarButton(FX.L(5395), devDept.Eyeshot.Control.ToolBarButton.styleType.PushButton, true, true);
            devDept.Eyeshot.Control.ToolBar toolBar = new devDept.Eyeshot.Control.ToolBar(devDept.Eyeshot.Control.ToolBar.positionType.HorizontalTopCenter, true, new devDept.Eyeshot.Control.ToolBarButton[] { button2, button3, button4, button5, button6 });
            Legend legend = new Legend(0.0, 100.0, FX.L(9004), FX.L(9015), new Point(0x18, 0x18), new Size(10, 0x1e), true, false, false, FX.L(9032), Color.Transparent, Color.Black, Color.Black, null, null, new Color[] { Color.FromArgb(0, 0, 0xff), Color.FromArgb(0, 0x7f, 0xff), Color.FromArgb(0, 0xff, 0xff), Color.FromArgb(0, 0xff, 0x7f), Color.FromArgb(0, 0xff, 0), Color.FromArgb(0x7f, 0xff, 0), Color.FromArgb(0xff, 0xff, 0), Color.FromArgb(0xff, 0x7f, 0), Color.FromArgb(0xff, 0, 0) }, false, false);
            Histogram histogram = new Histogram(30, 80, FX.L(9004), Color.Blue, Color.Gray, Color.Black, Color.Red, Color.LightYellow, false, true, false, FX.L(9032));
            OriginSymbol symbol = new OriginSymbol(10, originSymbolStyleType.Ball, new Font(FX.L(5412), 8f, FontStyle.Regular, GraphicsUnit.Point, 0), Color.Black, Color.Black, Color.Black, Color.Black, Color.Red, Color.Green, Color.Blue, FX.L(5453), FX.L(5466), FX.L(5469), FX.L(5472), true, null, false);
            RotateSettings controllerRotate = new RotateSettings(new MouseButton(mouseButtonsZPR.Middle, modifierKeys.None), 10.0, false, 1.0, rotationType.Trackball, rotationCenterType.CursorLocation, new Point3D(0.0, 0.0, 0.0), false);
            ZoomSettings controllerZoom = new ZoomSettings(new MouseButton(mouseButtonsZPR.Middle, modifierKeys.Shift), 0x19, true, zoomStyleType.AtCursorLocation, false, 1.0, Color.Empty, Camera.perspectiveFitType.Accurate, false, 10, true);
            PanSettings controllerPan = new PanSettings(new MouseButton(mouseButtonsZPR.Middle, modifierKeys.Ctrl), 0x19, true);
            NavigationSettings controllerNavigation = new NavigationSettings(Camera.navigationType.Examine, new MouseButton(mouseButtonsZPR.Left, modifierKeys.None), new Point3D(-1000.0, -1000.0, -1000.0), new Point3D(1000.0, 1000.0, 1000.0), 8.0, 50.0, 50.0);
            CoordinateSystemIcon coordinateSystemIcon = new CoordinateSystemIcon(new Font(FX.L(5412), 8f, FontStyle.Regular, GraphicsUnit.Point, 0), Color.Black, Color.Black, Color.Black, Color.Black, Color.FromArgb(80, 80, 80), Color.FromArgb(80, 80, 80), Color.OrangeRed, FX.L(5453), FX.L(5466), FX.L(5469), FX.L(5472), true, coordinateSystemPositionType.BottomLeft, 0x25, null, false);
            ViewCubeIcon viewCube = new ViewCubeIcon(coordinateSystemPositionType.TopRight, false, Color.FromArgb(220, 20, 60), true, FX.L(5475), FX.L(5486), FX.L(5495), FX.L(5504), FX.L(5515), FX.L(5522), Color.FromArgb(240, 0x4d, 0x4d, 0x4d), Color.FromArgb(240, 0x4d, 0x4d, 0x4d), Color.FromArgb(240, 0x4d, 0x4d, 0x4d), Color.FromArgb(240, 0x4d, 0x4d, 0x4d), Color.FromArgb(240, 0x4d, 0x4d, 0x4d), Color.FromArgb(240, 0x4d, 0x4d, 0x4d), 'S', 'N', 'W', 'E', true, null, Color.White, Color.Black, 120, true, true, null, null, null, null, null, null, false, new Quaternion(0.0, 0.0, 0.0, 1.0), true);
            Viewport viewport = new Viewport(new Point(0, 0), new Size(0x2e3, 0x32e), background, camera, new devDept.Eyeshot.Control.ToolBar[] { toolBar }, new Legend[] { legend }, histogram, displayType.Rendered, true, false, false, false, new Grid[0], new OriginSymbol[] { symbol }, false, controllerRotate, controllerZoom, controllerPan, controllerNavigation, coordinateSystemIcon, viewCube, viewType.Trimetric);
            Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            this.okButton = new UltraButton();
            this.cancelButton = new UltraButton();
            this.design = new Design();
            this.splitContainer = new SplitContainer();
            this.previewGroupBox = new UltraGroupBox();
            this.dimensionsGroupBox = new UltraGroupBox();
            this.heightLabel = new UltraLabel();
            this.widthLabel = new UltraLabel();
            this.heightCaptionLabel = new UltraLabel();
            this.widthCaptionLabel = new UltraLabel();
            this.scaleBox = new BatiNumericBox();
            this.scaleLabel = new UltraLabel();
            this.layersGroupBox = new UltraGroupBox();
            this.invertButton = new UltraButton();
            this.uncheckAllButton = new UltraButton();
            this.checkAllButton = new UltraButton();
            this.layersListView = new UltraListView();
            this.protocolButton = new UltraButton();
            ((ISupportInitialize) this.design).BeginInit();
            ((ISupportInitialize) this.splitContainer).BeginInit();
            this.splitContainer.Panel1.SuspendLayout();
            this.splitContainer.Panel2.SuspendLayout();
            this.splitContainer.SuspendLayout();
            ((ISupportInitialize) this.previewGroupBox).BeginInit();
            this.previewGroupBox.SuspendLayout();
            ((ISupportInitialize) this.dimensionsGroupBox).BeginInit();
            this.dimensionsGroupBox.SuspendLayout();
            ((ISupportInitialize) this.scaleBox).BeginInit();
            ((ISupportInitialize) this.layersGroupBox).BeginInit();
            this.layersGroupBox.SuspendLayout();
            ((ISupportInitialize) this.layersListView).BeginInit();
            base.SuspendLayout();
            this.okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.okButton.DialogResult = DialogResult.OK;
            this.okButton.ImeMode = ImeMode.NoControl;
            this.okButton.Location = new Point(0x429, 0x36d);
            this.okButton.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.okButton.Name = FX.L(9071);
            this.okButton.Size = new Size(0x87, 40);
            this.okButton.TabIndex = 10;
            this.okButton.Text = FX.L(9090);
            this.okButton.Click += new EventHandler(this.okButton_Click);
            this.cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.cancelButton.DialogResult = DialogResult.Cancel;
            this.cancelButton.ImeMode = ImeMode.NoControl;
            this.cancelButton.Location = new Point(0x38f, 0x36d);
            this.cancelButton.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.cancelButton.Name = FX.L(2704);
            this.cancelButton.Size = new Size(0x87, 40);
            this.cancelButton.TabIndex = 13;
            this.cancelButton.Text = FX.L(9111);
            this.cancelButton.Click += new EventHandler(this.cancelButton_Click);
            this.design.Cursor = Cursors.Default;
            this.design.Dock = DockStyle.Fill;
            this.design.Font = new Font(FX.L(5412), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.design.Location = new Point(3, 0x17);
            this.design.Name = FX.L(9130);
            this.design.ProgressBar = progressBar;
            this.design.Rendered = rendered;
            this.design.Size = new Size(0x2e3, 0x32e);
            this.design.TabIndex = 14;
            this.design.Text = FX.L(9130);
            this.design.Viewports.Add(viewport);
            this.splitContainer.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.splitContainer.Location = new Point(0x12, 0x12);
            this.splitContainer.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.splitContainer.Name = FX.L(6927);
            this.splitContainer.Panel1.Controls.Add(this.previewGroupBox);
            this.splitContainer.Panel2.Controls.Add(this.dimensionsGroupBox);
            this.splitContainer.Panel2.Controls.Add(this.layersGroupBox);
            this.splitContainer.Size = new Size(0x4a1, 840);
            this.splitContainer.SplitterDistance = 0x2e9;
            this.splitContainer.SplitterWidth = 6;
            this.splitContainer.TabIndex = 15;
            this.previewGroupBox.Controls.Add(this.design);
            this.previewGroupBox.Dock = DockStyle.Fill;
            this.previewGroupBox.Location = new Point(0, 0);
            this.previewGroupBox.Margin = new System.Windows.Forms.Padding(5);
            this.previewGroupBox.Name = FX.L(9145);
            this.previewGroupBox.Size = new Size(0x2e9, 840);
            this.previewGroupBox.TabIndex = 15;
            this.previewGroupBox.Text = FX.L(3214);
            this.dimensionsGroupBox.Controls.Add(this.heightLabel);
            this.dimensionsGroupBox.Controls.Add(this.widthLabel);
            this.dimensionsGroupBox.Controls.Add(this.heightCaptionLabel);
            this.dimensionsGroupBox.Controls.Add(this.widthCaptionLabel);
            this.dimensionsGroupBox.Controls.Add(this.scaleBox);
            this.dimensionsGroupBox.Controls.Add(this.scaleLabel);
            this.dimensionsGroupBox.Dock = DockStyle.Bottom;
            this.dimensionsGroupBox.Location = new Point(0, 0x2a0);
            this.dimensionsGroupBox.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.dimensionsGroupBox.Name = FX.L(9166);
            this.dimensionsGroupBox.Size = new Size(0x1b2, 0xa8);
            this.dimensionsGroupBox.TabIndex = 20;
            this.dimensionsGroupBox.Text = FX.L(9181);
            appearance.TextVAlignAsString = FX.L(2926);
            this.heightLabel.Appearance = appearance;
            this.heightLabel.BorderStyleOuter = UIElementBorderStyle.Solid;
            this.heightLabel.Font = new Font(FX.L(5412), 8.25f, FontStyle.Bold, GraphicsUnit.Point, 0);
            this.heightLabel.Location = new Point(0xb1, 0x6d);
            this.heightLabel.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.heightLabel.Name = FX.L(9226);
            this.heightLabel.Size = new Size(0x7b, 0x1d);
            this.heightLabel.TabIndex = 0x16;
            this.heightLabel.Text = FX.L(9226);
            appearance2.TextVAlignAsString = FX.L(2926);
            this.widthLabel.Appearance = appearance2;
            this.widthLabel.BorderStyleOuter = UIElementBorderStyle.Solid;
            this.widthLabel.Font = new Font(FX.L(5412), 8.25f, FontStyle.Bold, GraphicsUnit.Point, 0);
            this.widthLabel.Location = new Point(0xb1, 0x4d);
            this.widthLabel.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.widthLabel.Name = FX.L(9245);
            this.widthLabel.Size = new Size(0x7b, 0x1d);
            this.widthLabel.TabIndex = 0x11;
            this.widthLabel.Text = FX.L(9245);
            this.heightCaptionLabel.ImeMode = ImeMode.NoControl;
            this.heightCaptionLabel.Location = new Point(9, 0x70);
            this.heightCaptionLabel.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.heightCaptionLabel.Name = FX.L(9264);
            this.heightCaptionLabel.Size = new Size(0x9f, 0x23);
            this.heightCaptionLabel.TabIndex = 20;
            this.heightCaptionLabel.Text = FX.L(9295);
            this.widthCaptionLabel.ImeMode = ImeMode.NoControl;
            this.widthCaptionLabel.Location = new Point(9, 0x4d);
            this.widthCaptionLabel.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.widthCaptionLabel.Name = FX.L(9314);
            this.widthCaptionLabel.Size = new Size(0x9f, 0x23);
            this.widthCaptionLabel.TabIndex = 0x12;
            this.widthCaptionLabel.Text = FX.L(9343);
            this.scaleBox.BackColor = SystemColors.Control;
            this.scaleBox.BatiValueType = eRennotraNumericValueType.Generic;
            this.scaleBox.DecimalPlaces = 6;
            this.scaleBox.LabelWidth = 60;
            this.scaleBox.Location = new Point(0xb1, 0x28);
            this.scaleBox.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.scaleBox.MaxValue = 9999.0;
            this.scaleBox.MinValue = -9999.0;
            this.scaleBox.Name = FX.L(9366);
            this.scaleBox.Size = new Size(0x7b, 0x25);
            this.scaleBox.TabIndex = 15;
            this.scaleBox.Value = 1.0;
            this.scaleBox.ValueChanged += new EventHandler(this.scaleBox_ValueChanged);
            this.scaleLabel.ImeMode = ImeMode.NoControl;
            this.scaleLabel.Location = new Point(9, 0x2b);
            this.scaleLabel.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.scaleLabel.Name = FX.L(9393);
            this.scaleLabel.Size = new Size(0x9f, 0x23);
            this.scaleLabel.TabIndex = 14;
            this.scaleLabel.Text = FX.L(9420);
            this.layersGroupBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.layersGroupBox.Controls.Add(this.invertButton);
            this.layersGroupBox.Controls.Add(this.uncheckAllButton);
            this.layersGroupBox.Controls.Add(this.checkAllButton);
            this.layersGroupBox.Controls.Add(this.layersListView);
            this.layersGroupBox.Location = new Point(4, 7);
            this.layersGroupBox.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.layersGroupBox.Name = FX.L(9459);
            this.layersGroupBox.Size = new Size(0x1ab, 0x28f);
            this.layersGroupBox.TabIndex = 0x10;
            this.layersGroupBox.Text = FX.L(9476);
            this.invertButton.ImeMode = ImeMode.NoControl;
            this.invertButton.Location = new Point(250, 0x1d);
            this.invertButton.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.invertButton.Name = FX.L(9507);
            this.invertButton.Size = new Size(0x6a, 40);
            this.invertButton.TabIndex = 0x12;
            this.invertButton.Text = FX.L(9520);
            this.invertButton.Click += new EventHandler(this.invertButton_Click);
            this.uncheckAllButton.ImeMode = ImeMode.NoControl;
            this.uncheckAllButton.Location = new Point(0x87, 0x1d);
            this.uncheckAllButton.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.uncheckAllButton.Name = FX.L(9543);
            this.uncheckAllButton.Size = new Size(0x6a, 40);
            this.uncheckAllButton.TabIndex = 0x11;
            this.uncheckAllButton.Text = FX.L(9554);
            this.uncheckAllButton.Click += new EventHandler(this.uncheckAllButton_Click);
            this.checkAllButton.ImeMode = ImeMode.NoControl;
            this.checkAllButton.Location = new Point(9, 0x1d);
            this.checkAllButton.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.checkAllButton.Name = FX.L(9565);
            this.checkAllButton.Size = new Size(0x75, 40);
            this.checkAllButton.TabIndex = 0x10;
            this.checkAllButton.Text = FX.L(9578);
            this.checkAllButton.Click += new EventHandler(this.checkAllButton_Click);
            this.layersListView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.layersListView.Location = new Point(9, 0x4e);
            this.layersListView.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.layersListView.Name = FX.L(9587);
            this.layersListView.Size = new Size(0x199, 0x233);
            this.layersListView.TabIndex = 0x10;
            this.layersListView.Text = FX.L(9614);
            this.layersListView.ItemCheckStateChanged += new ItemCheckStateChangedEventHandler(this.layersListView_ItemCheckStateChanged);
            this.layersListView.Click += new EventHandler(this.layersListView_Click);
            this.protocolButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.protocolButton.ImeMode = ImeMode.NoControl;
            this.protocolButton.Location = new Point(13, 0x36d);
            this.protocolButton.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.protocolButton.Name = FX.L(9633);
            this.protocolButton.Size = new Size(200, 40);
            this.protocolButton.TabIndex = 0x10;
            this.protocolButton.Text = FX.L(9650);
            this.protocolButton.Click += new EventHandler(this.protocolButton_Click);
            this.AutoScaleDimensions = new SizeF(9f, 20f);
            this.AutoScaleMode = AutoScaleMode.Font;
            base.ClientSize = new Size(0x4c6, 0x3a3);
            base.Controls.Add(this.splitContainer);
            base.Controls.Add(this.cancelButton);
            base.Controls.Add(this.okButton);
            base.Controls.Add(this.protocolButton);
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = FX.L(9693);
            base.ShowIcon = false;
            this.Text = FX.L(9714);
            base.Load += new EventHandler(this.ImportDlg3_Load);
            ((ISupportInitialize) this.design).EndInit();
            this.splitContainer.Panel1.ResumeLayout(false);
            this.splitContainer.Panel2.ResumeLayout(false);
            ((ISupportInitialize) this.splitContainer).EndInit();
            this.splitContainer.ResumeLayout(false);
            ((ISupportInitialize) this.previewGroupBox).EndInit();
            this.previewGroupBox.ResumeLayout(false);
            ((ISupportInitialize) this.dimensionsGroupBox).EndInit();
            this.dimensionsGroupBox.ResumeLayout(false);
            ((ISupportInitialize) this.scaleBox).EndInit();
            ((ISupportInitialize) this.layersGroupBox).EndInit();
            this.layersGroupBox.ResumeLayout(false);
            ((ISupportInitialize) this.layersListView).EndInit();
            base.ResumeLayout(false);
        }

        /// <summary>
        /// Returns null until the OK click has created the importer.
        /// </summary>
        public Torvolio.CyCore.V2D.V2DObjectList V2dObjects
        {
            get
            {
                if (this.importer == null)
                {
                    return null;
                }
                return this.importer.dxfDrawObjects;
            }
        }
    }
}
