/*
 * Provides a dialog page for editing a PowerSymbolProperties object: its 2D symbol size, line
 * colour and transfer scope, and an optional 3D object with size and height. OnInitDialogPage
 * takes the object from Data and fills the file selectors and the component label.
 * UpdateDialogData(false) copies the properties into the controls, and UpdateDialogData(true)
 * writes the controls back. Control events go to OnChange, OnChangeProps or the file handlers,
 * which mark the page changed, write values back and redraw a preview. The inherited
 * updatingDialogData flag is set while controls are filled from code, so that the change handlers
 * ignore the events this fires.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.PowerPlan
{
    public class PowerSymbolPropertiesPage : CyGUI.Base.CyUserDialogPage
    {
        CheckBox chkFixAspectRatio;
        /// <summary>
        /// Set in OnInitDialogPage from Data; while it is null, UpdateDialogData returns Nothing
        /// and leaves the controls alone.
        /// </summary>
        PowerSymbolProperties symbolProperties;
        readonly Container components;
        /// <summary>
        /// A new PowerSymbol built from the properties' parent; UpdatePreview clones it to make the
        /// preview symbol.
        /// </summary>
        private PowerSymbol symbolParent;
        private Panel panel1;
        private CheckBox chkDistorted;
        private Label lblLength3D;
        private Label lblObjectFile;
        private Label lblDepth3D;
        private NumericEditor numWidth3D;
        private CatalogFileSelector catalogObject;
        private NumericEditor numDepth3D;
        private Label lblHeight;
        private CheckBox chk3DObjects;
        private NumericEditor numSymbolHeight;
        private NumericEditor numSymbolWidth;
        private Label lblSymbolLength;
        private NumericEditor numHeight3D;
        private NumericEditor numPosZ;
        private Label lblPosZ;
        private Label lblHeight3D;
        private RadioButton optBuilding;
        private RadioButton optStory;
        private RadioButton optRoom;
        private RadioButton optThis;
        private GroupBox grp3D;
        private GroupBox grpCommon;
        private Label lblComponent;
        private Label lblPreview;
        private CatalogFileSelector catalogSymbol;
        private View2DControl view2DControl;
        private Label lblSymbolFile;
        private ColorSelector cboLineColor;
        private Label label5;
        private GroupBox grp2D;
        private GroupBox grpAdjustType;
        /// <summary>
        /// Created once, on the first UpdatePreview that has a parent, and reused after that; later
        /// calls only copy properties into it.
        /// </summary>
        private PowerSymbol previewSymbol;
        public PowerSymbolPropertiesPage()
        {
            // Created before InitializeComponent; Dispose disposes it.
            components = new System.ComponentModel.Container();

            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // De-subscribe from event
                numSymbolHeight.ValueChanged -= OnChangeProps;
                numSymbolWidth.ValueChanged -= OnChangeProps;

                numHeight3D.ValueChanging -= OnChangeProps;
                numHeight3D.ValueChanged -= OnChangeProps;
                numWidth3D.ValueChanging -= OnChangeProps;
                numWidth3D.ValueChanged -= OnChangeProps;
                numDepth3D.ValueChanging -= OnChangeProps;
                numDepth3D.ValueChanged -= OnChangeProps;

                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        protected override void OnInitDialogPage(object sender, CyGUI.Base.CyInitDialogEventArgs e)
        {
            //Cast his proroperties to SymbolProperties
            symbolProperties = Data as PowerSymbolProperties;
            if (symbolProperties != null)
            {
                this.symbolParent = new PowerSymbol(symbolProperties.Parent as PowerSymbol);
                catalogSymbol.Category = CatalogCategoryType.SymbolFile2D;
                // The properties hold paths relative to the default paths. The selectors need
                // absolute paths, and GetRelativePath turns them back when saving (see
                // UpdateDialogData and OnCatFileChanged).
                catalogSymbol.File = IOManager.IORegistry[CyFileType.SymbolFile2D].DefaultPaths.GetAbsolutePath(symbolProperties.SymbolFile);

                catalogObject.Category = CatalogCategoryType.SymbolFile3D;
                catalogObject.File = IOManager.IORegistry[CyFileType.SymbolFile3D].DefaultPaths.GetAbsolutePath(symbolProperties.Object3D);


                if (symbolParent != null)
                {
                    // --- Text 자동 적용  ---
                    SymbolLoader tempLoader = new();
                    // The symbol file is loaded only to read its LogicalName for the label below.
                    tempLoader.Load(catalogSymbol.File);

                    string FileTypeName = tempLoader.LogicalName;
                    // Looks up the catalog entry whose Name equals the enum name of the symbol
                    // type. CommonDevice shows the file's logical name; every other type shows the
                    // catalog description.
                    PowerItemInfo info = PowerPlan.PowerItemList.Find((item) => item.Name == symbolParent.PowerSymbolType.ToString());
                    if (info.Name != "CommonDevice")
                        lblComponent.Text = info.Description;
                    else
                        lblComponent.Text = FileTypeName;
                }
            }
            base.OnInitDialogPage(sender, e);
        }

        private void OnChangeProps(object sender, PropertiesPreviewEventArgs e)
        {
            base.OnNonVisualParamChanged(sender, e);

            UpdatePreview();
        }

        protected override CyGUI.Base.UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Setting control values raises their change events, which lead back here through
            // OnChangeProps; this guard stops that loop.
            if (updatingDialogData)
                return CyGUI.Base.UpdateDialogDataResult.NoChangeForm;
            if (symbolProperties == null)
                return CyGUI.Base.UpdateDialogDataResult.Nothing;

            updatingDialogData = true;

            CyGUI.Base.UpdateDialogDataResult result;
            // false loads the properties into the controls; true writes the controls back into the
            // properties.
            if (!updateDialogData)
            {
                numSymbolHeight.Value = symbolProperties.Height;
                numSymbolWidth.Value = symbolProperties.Width;
                chkFixAspectRatio.Checked = !symbolProperties.KeepAspectRatio;
                cboLineColor.Color = symbolProperties.LineColor;

                optThis.Checked = symbolProperties.TransferSettings == PowerRepTransferSettings.Object;
                optRoom.Checked = symbolProperties.TransferSettings == PowerRepTransferSettings.Room;
                optStory.Checked = symbolProperties.TransferSettings == PowerRepTransferSettings.Story;
                optBuilding.Checked = symbolProperties.TransferSettings == PowerRepTransferSettings.Building;
                chk3DObjects.Checked = !symbolProperties.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D);
                if (chk3DObjects.Checked)
                {
                    if (symbolProperties.Object3DSize != null)
                    {
                        numWidth3D.Value = symbolProperties.Object3DSize.x;
                        numDepth3D.Value = symbolProperties.Object3DSize.y;
                        numHeight3D.Value = symbolProperties.Object3DSize.z;
                    }
                    chkDistorted.Checked = symbolProperties.ScaleDistorted;
                }

                numPosZ.Value = symbolProperties.FixedPosition.z;
                result = CyGUI.Base.UpdateDialogDataResult.UpdateOnlyThisForm;
            }
            else
            {
                //Update after Apply is pressed
                symbolProperties.Height = numSymbolHeight.Value;
                symbolProperties.Width = numSymbolWidth.Value;
                symbolProperties.KeepAspectRatio = !chkFixAspectRatio.Checked;
                symbolProperties.LineColor = cboLineColor.Color;
                // Building is used when none of the other three buttons is checked.
                PowerRepTransferSettings option = PowerRepTransferSettings.Building;
                if (optThis.Checked) option = PowerRepTransferSettings.Object;
                else if (optStory.Checked) option = PowerRepTransferSettings.Story;
                else if (optRoom.Checked) option = PowerRepTransferSettings.Room;
                symbolProperties.TransferSettings = option;

                if (chk3DObjects.Checked)
                {
                    // Turning 3D on clears the NoObject3D flag, and only that flag.
                    if (symbolProperties.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D))
                        symbolProperties.PlaceSettings &= ~PowerItemPlaceSettings.NoObject3D;
                    if (symbolProperties.Object3DSize != null)
                    {
                        symbolProperties.Object3DSize.x = numWidth3D.Value;
                        symbolProperties.Object3DSize.y = numDepth3D.Value;
                        symbolProperties.Object3DSize.z = numHeight3D.Value;
                    }
                    symbolProperties.ScaleDistorted = chkDistorted.Checked;
                }
                else
                {
                    // Turning 3D off only sets the flag; the stored 3D size, distortion and file
                    // are kept.
                    symbolProperties.PlaceSettings |= PowerItemPlaceSettings.NoObject3D;
                }
                symbolProperties.FixedPosition.z = numPosZ.Value;
                symbolProperties.Object3D = IOManager.IORegistry[CyFileType.SymbolFile3D].DefaultPaths.GetRelativePath(catalogObject.File);

                result = CyGUI.Base.UpdateDialogDataResult.UpdateBothForms;
            }
            // Runs in both directions while updatingDialogData is still set, so putting the
            // adjusted sizes into the editors does not start OnChangeProps again.
            if (UpdateProportionalSize(symbolProperties))
            {
                numSymbolWidth.Value = symbolProperties.Width;
                numSymbolHeight.Value = symbolProperties.Height;
            }
            updatingDialogData = false;

            numSymbolWidth.Enabled = chkFixAspectRatio.Checked;
            panel1.Enabled = chk3DObjects.Checked;
            numDepth3D.Enabled = numWidth3D.Enabled = numHeight3D.Enabled = symbolProperties.Object3DSize != null;
            return result;
        }

        /// <summary>
        /// Gives false when the properties are null or the ratio is free. Otherwise one side is
        /// derived from the other: with KeepWidth, width 0.6 and ratio 2, height becomes 0.3;
        /// without it, height 0.3 gives width 0.6.
        /// </summary>
        static bool UpdateProportionalSize(SymbolProperties properties)
        {
            //Update the size if proportional
            if (properties == null || !properties.KeepAspectRatio)
                return false;

            if (properties.KeepWidth)
                properties.Height = properties.Width / properties.GetSymbolAspectRatio();
            else
                properties.Width = properties.Height * properties.GetSymbolAspectRatio();
            return true;
        }

        /// <summary>
        /// Preview displays a copy of the parent symbol with the page's properties.
        /// </summary>
        private void UpdatePreview(bool updateObjects = false)
        {
            // The view is cleared on every call and the preview is inserted again, so the view
            // holds only one copy.
            view2DControl.ClearView();
            if (previewSymbol == null)
            {
                previewSymbol = this.symbolParent?.Clone() as PowerSymbol;
            }
            if (previewSymbol == null)
            {
                return;
            }

            // Copies the current symbolProperties into the preview, so it shows values written
            // back but not yet applied.
            previewSymbol.Props.CopyValuesFrom(this.symbolProperties);

            // Only OnCatFileChanged passes true, to rebuild the 2D objects after the symbol file
            // changes.
            if (updateObjects)
                previewSymbol.UpdateV2dObjects();

            view2DControl.Insert(previewSymbol);
            view2DControl.ZoomAll();
            view2DControl.Refresh();
        }

        /// <summary>
        /// Builds and lays out the controls from resources, then wires their events. The radio
        /// buttons and the colour selector go to OnChange, the size editors to OnChangeProps, the
        /// file selectors to their file handlers, and the 3D check box to
        /// On3DEnabledCheckedChanged.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new(typeof(PowerSymbolPropertiesPage));
            chkFixAspectRatio = new();
            optBuilding = new();
            optStory = new();
            optRoom = new();
            optThis = new();
            lblHeight = new Label();
            numSymbolHeight = new NumericEditor();
            numSymbolWidth = new NumericEditor();
            lblSymbolLength = new Label();
            panel1 = new Panel();
            numPosZ = new NumericEditor();
            lblPosZ = new Label();
            lblHeight3D = new Label();
            numHeight3D = new NumericEditor();
            chkDistorted = new CheckBox();
            lblLength3D = new Label();
            lblObjectFile = new Label();
            lblDepth3D = new Label();
            numWidth3D = new NumericEditor();
            catalogObject = new CatalogFileSelector();
            numDepth3D = new NumericEditor();
            chk3DObjects = new CheckBox();
            grp3D = new GroupBox();
            grpCommon = new GroupBox();
            lblComponent = new Label();
            lblPreview = new Label();
            catalogSymbol = new CatalogFileSelector();
            view2DControl = new View2DControl();
            lblSymbolFile = new Label();
            cboLineColor = new ColorSelector();
            label5 = new Label();
            grp2D = new GroupBox();
            grpAdjustType = new GroupBox();
            ((ISupportInitialize)numSymbolHeight).BeginInit();
            ((ISupportInitialize)numSymbolWidth).BeginInit();
            panel1.SuspendLayout();
            ((ISupportInitialize)numPosZ).BeginInit();
            ((ISupportInitialize)numHeight3D).BeginInit();
            ((ISupportInitialize)numWidth3D).BeginInit();
            ((ISupportInitialize)numDepth3D).BeginInit();
            grp3D.SuspendLayout();
            grpCommon.SuspendLayout();
            ((ISupportInitialize)view2DControl).BeginInit();
            grp2D.SuspendLayout();
            grpAdjustType.SuspendLayout();
            ((ISupportInitialize)this).BeginInit();
            SuspendLayout();
            // 
            // chkFixAspectRatio
            // 
            resources.ApplyResources(chkFixAspectRatio, "chkDistortedSymbol");
            chkFixAspectRatio.Name = "chkDistortedSymbol";
            chkFixAspectRatio.UseVisualStyleBackColor = true;
            // 
            // optBuilding
            // 
            resources.ApplyResources(optBuilding, "optBuilding");
            optBuilding.Name = "optBuilding";
            optBuilding.TabStop = true;
            optBuilding.UseVisualStyleBackColor = true;
            optBuilding.CheckedChanged += OnChange;
            // 
            // optStory
            // 
            resources.ApplyResources(optStory, "optStory");
            optStory.Name = "optStory";
            optStory.TabStop = true;
            optStory.UseVisualStyleBackColor = true;
            optStory.CheckedChanged += OnChange;
            // 
            // optRoom
            // 
            resources.ApplyResources(optRoom, "optRoom");
            optRoom.Name = "optRoom";
            optRoom.TabStop = true;
            optRoom.UseVisualStyleBackColor = true;
            optRoom.CheckedChanged += OnChange;
            // 
            // optThis
            // 
            resources.ApplyResources(optThis, "optThis");
            optThis.Name = "optThis";
            optThis.TabStop = true;
            optThis.UseVisualStyleBackColor = true;
            optThis.CheckedChanged += OnChange;
            // 
            // lblHeight
            // 
            resources.ApplyResources(lblHeight, "lblHeight");
            lblHeight.Name = "lblHeight";
            // 
            // numSymbolHeight
            // 
            numSymbolHeight.BackColor = Color.Transparent;
            numSymbolHeight.DecimalPlaces = 2;
            resources.ApplyResources(numSymbolHeight, "numSymbolHeight");
            numSymbolHeight.MaxValue = 10000D;
            numSymbolHeight.Name = "numSymbolHeight";
            numSymbolHeight.Value = 0.3D;
            numSymbolHeight.ValueType = NumericValueType.Height;
            numSymbolHeight.ValueChanged += OnChangeProps;
            // 
            // numSymbolWidth
            // 
            numSymbolWidth.BackColor = Color.Transparent;
            numSymbolWidth.DecimalPlaces = 2;
            resources.ApplyResources(numSymbolWidth, "numSymbolWidth");
            numSymbolWidth.MaxValue = 10000D;
            numSymbolWidth.Name = "numSymbolWidth";
            numSymbolWidth.Value = 0.3D;
            numSymbolWidth.ValueType = NumericValueType.Height;
            numSymbolWidth.ValueChanged += OnChangeProps;
            // 
            // lblSymbolLength
            // 
            resources.ApplyResources(lblSymbolLength, "lblSymbolLength");
            lblSymbolLength.Name = "lblSymbolLength";
            // 
            // panel1
            // 
            resources.ApplyResources(panel1, "panel1");
            panel1.Controls.Add(numPosZ);
            panel1.Controls.Add(lblPosZ);
            panel1.Controls.Add(lblHeight3D);
            panel1.Controls.Add(numHeight3D);
            panel1.Controls.Add(chkDistorted);
            panel1.Controls.Add(lblLength3D);
            panel1.Controls.Add(lblObjectFile);
            panel1.Controls.Add(lblDepth3D);
            panel1.Controls.Add(numWidth3D);
            panel1.Controls.Add(catalogObject);
            panel1.Controls.Add(numDepth3D);
            panel1.Name = "panel1";
            // 
            // numPosZ
            // 
            numPosZ.BackColor = Color.Transparent;
            numPosZ.DecimalPlaces = 2;
            resources.ApplyResources(numPosZ, "numPosZ");
            numPosZ.MaxValue = 10000D;
            numPosZ.Name = "numPosZ";
            numPosZ.Value = 0.3D;
            numPosZ.ValueType = NumericValueType.Height;
            // 
            // lblPosZ
            // 
            resources.ApplyResources(lblPosZ, "lblPosZ");
            lblPosZ.Name = "lblPosZ";
            // 
            // lblHeight3D
            // 
            lblHeight3D.AccessibleRole = AccessibleRole.StaticText;
            resources.ApplyResources(lblHeight3D, "lblHeight3D");
            lblHeight3D.Name = "lblHeight3D";
            // 
            // numHeight3D
            // 
            numHeight3D.BackColor = Color.Transparent;
            numHeight3D.DecimalPlaces = 2;
            resources.ApplyResources(numHeight3D, "numHeight3D");
            numHeight3D.MaxValue = 1000000D;
            numHeight3D.MinValue = 0.0001D;
            numHeight3D.Name = "numHeight3D";
            numHeight3D.Value = 0.3D;
            numHeight3D.ValueType = NumericValueType.Height;
            numHeight3D.ValueChanging += OnChangeProps;
            numHeight3D.ValueChanged += OnChangeProps;
            // 
            // chkDistorted
            // 
            resources.ApplyResources(chkDistorted, "chkDistorted");
            chkDistorted.Name = "chkDistorted";
            chkDistorted.UseVisualStyleBackColor = true;
            // 
            // lblLength3D
            // 
            resources.ApplyResources(lblLength3D, "lblLength3D");
            lblLength3D.Name = "lblLength3D";
            // 
            // lblObjectFile
            // 
            resources.ApplyResources(lblObjectFile, "lblObjectFile");
            lblObjectFile.Name = "lblObjectFile";
            // 
            // lblDepth3D
            // 
            lblDepth3D.AccessibleRole = AccessibleRole.StaticText;
            resources.ApplyResources(lblDepth3D, "lblDepth3D");
            lblDepth3D.Name = "lblDepth3D";
            // 
            // numWidth3D
            // 
            numWidth3D.BackColor = Color.Transparent;
            numWidth3D.DecimalPlaces = 2;
            resources.ApplyResources(numWidth3D, "numWidth3D");
            numWidth3D.MaxValue = 1000000D;
            numWidth3D.MinValue = 0.0001D;
            numWidth3D.Name = "numWidth3D";
            numWidth3D.Value = 0.3D;
            numWidth3D.ValueType = NumericValueType.Height;
            numWidth3D.ValueChanging += OnChangeProps;
            numWidth3D.ValueChanged += OnChangeProps;
            // 
            // catalogObject
            // 
            catalogObject.AllowUseObjectSize = true;
            catalogObject.DisplayFilter = null;
            resources.ApplyResources(catalogObject, "catalogObject");
            catalogObject.Name = "catalogObject";
            catalogObject.SplitButton = false;
            catalogObject.UseVisualStyleBackColor = true;
            catalogObject.FileChanged += OnCatFileObject3DChaned;
            // 
            // numDepth3D
            // 
            numDepth3D.BackColor = Color.Transparent;
            numDepth3D.DecimalPlaces = 2;
            resources.ApplyResources(numDepth3D, "numDepth3D");
            numDepth3D.MaxValue = 1000000D;
            numDepth3D.MinValue = 0.0001D;
            numDepth3D.Name = "numDepth3D";
            numDepth3D.Value = 0.3D;
            numDepth3D.ValueType = NumericValueType.Height;
            numDepth3D.ValueChanging += OnChangeProps;
            numDepth3D.ValueChanged += OnChangeProps;
            // 
            // chk3DObjects
            // 
            resources.ApplyResources(chk3DObjects, "chk3DObjects");
            chk3DObjects.Name = "chk3DObjects";
            chk3DObjects.UseVisualStyleBackColor = true;
            chk3DObjects.CheckedChanged += On3DEnabledCheckedChanged;
            // 
            // grp3D
            // 
            grp3D.Controls.Add(panel1);
            grp3D.Controls.Add(chk3DObjects);
            resources.ApplyResources(grp3D, "grp3D");
            grp3D.Name = "grp3D";
            grp3D.TabStop = false;
            // 
            // grpCommon
            // 
            grpCommon.Controls.Add(lblComponent);
            resources.ApplyResources(grpCommon, "grpCommon");
            grpCommon.Name = "grpCommon";
            grpCommon.TabStop = false;
            // 
            // lblComponent
            // 
            resources.ApplyResources(lblComponent, "lblComponent");
            lblComponent.Name = "lblComponent";
            // 
            // lblPreview
            // 
            resources.ApplyResources(lblPreview, "lblPreview");
            lblPreview.Name = "lblPreview";
            // 
            // catalogSymbol
            // 
            catalogSymbol.AllowUseObjectSize = true;
            catalogSymbol.DisplayFilter = null;
            resources.ApplyResources(catalogSymbol, "catalogSymbol");
            catalogSymbol.Name = "catalogSymbol";
            catalogSymbol.SplitButton = false;
            catalogSymbol.UseVisualStyleBackColor = true;
            catalogSymbol.FileChanged += OnCatFileChanged;
            // 
            // view2DControl
            // 
            view2DControl.AllowZoom = false;
            view2DControl.BackColor = Color.White;
            view2DControl.DisablePainting = false;
            view2DControl.DrawGraphics = false;
            view2DControl.HideLineWidth = false;
            resources.ApplyResources(view2DControl, "view2DControl");
            view2DControl.Name = "view2DControl";
            view2DControl.Loaded += View2DControl_Loaded;
            // 
            // lblSymbolFile
            // 
            resources.ApplyResources(lblSymbolFile, "lblSymbolFile");
            lblSymbolFile.Name = "lblSymbolFile";
            // 
            // cboLineColor
            // 
            cboLineColor.Color = Color.White;
            resources.ApplyResources(cboLineColor, "clrLineColor");
            cboLineColor.Name = "clrLineColor";
            cboLineColor.ColorChanged += OnChange;
            // 
            // label5
            // 
            resources.ApplyResources(label5, "label5");
            label5.Name = "label5";
            // 
            // grp2D
            // 
            grp2D.Controls.Add(grpAdjustType);
            grp2D.Controls.Add(label5);
            grp2D.Controls.Add(cboLineColor);
            grp2D.Controls.Add(lblSymbolFile);
            grp2D.Controls.Add(view2DControl);
            grp2D.Controls.Add(catalogSymbol);
            grp2D.Controls.Add(chkFixAspectRatio);
            grp2D.Controls.Add(lblPreview);
            grp2D.Controls.Add(lblHeight);
            grp2D.Controls.Add(numSymbolHeight);
            grp2D.Controls.Add(lblSymbolLength);
            grp2D.Controls.Add(numSymbolWidth);
            resources.ApplyResources(grp2D, "grp2D");
            grp2D.Name = "grp2D";
            grp2D.TabStop = false;
            // 
            // grpAdjustType
            // 
            grpAdjustType.Controls.Add(optThis);
            grpAdjustType.Controls.Add(optRoom);
            grpAdjustType.Controls.Add(optBuilding);
            grpAdjustType.Controls.Add(optStory);
            resources.ApplyResources(grpAdjustType, "grpAdjustType");
            grpAdjustType.Name = "grpAdjustType";
            grpAdjustType.TabStop = false;
            // 
            // PowerSymbolPropertiesPage
            // 
            Controls.Add(grpCommon);
            Controls.Add(grp2D);
            Controls.Add(grp3D);
            Name = "PowerSymbolPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((ISupportInitialize)numSymbolHeight).EndInit();
            ((ISupportInitialize)numSymbolWidth).EndInit();
            panel1.ResumeLayout(false);
            panel1.PerformLayout();
            ((ISupportInitialize)numPosZ).EndInit();
            ((ISupportInitialize)numHeight3D).EndInit();
            ((ISupportInitialize)numWidth3D).EndInit();
            ((ISupportInitialize)numDepth3D).EndInit();
            grp3D.ResumeLayout(false);
            grp3D.PerformLayout();
            grpCommon.ResumeLayout(false);
            grpCommon.PerformLayout();
            ((ISupportInitialize)view2DControl).EndInit();
            grp2D.ResumeLayout(false);
            grp2D.PerformLayout();
            grpAdjustType.ResumeLayout(false);
            grpAdjustType.PerformLayout();
            ((ISupportInitialize)this).EndInit();
            ResumeLayout(false);
        }

        /// <summary>
        /// The first preview is drawn once the view control has loaded.
        /// </summary>
        private void View2DControl_Loaded(object sender, EventArgs e) => UpdatePreview();

        private void OnCatFileObject3DChaned(object sender, FileChangedEventArgs e)
        {
            // If the file gives no scene node, the properties stay as they were, but the page is
            // still marked changed at the end.
            ISceneNode node = SceneManager.LoadSceneNode(e.FileName);
            if (node != null)
            {
                // Uses the node's world extents as the new reference size for proportional scaling
                // in OnChangeProps.
                symbolProperties.Object3DSize = node.GetWorldExtends();
                if (symbolProperties.Object3DSize != null)
                {
                    // Set so that filling the three editors does not make them rescale one
                    // another.
                    updatingDialogData = true;
                    // Rounded to four decimals, for example 0.123456 becomes 0.1235.
                    numWidth3D.Value = CyMath.Util.Round(symbolProperties.Object3DSize.x, 4);
                    numDepth3D.Value = CyMath.Util.Round(symbolProperties.Object3DSize.y, 4);
                    numHeight3D.Value = CyMath.Util.Round(symbolProperties.Object3DSize.z, 4);
                    updatingDialogData = false;
                }
                symbolProperties.Object3D = IOManager.IORegistry[CyFileType.SymbolFile3D].DefaultPaths.GetRelativePath(e.FileName);
            }
            OnDialogPageChanged(this, null);
        }

        private void OnCatFileChanged(object sender, FileChangedEventArgs e)
        {
            symbolProperties.SymbolFile = IOManager.IORegistry[CyFileType.SymbolFile2D].DefaultPaths.GetRelativePath(e.FileName);
            UpdatePreview(true);
            OnDialogPageChanged(this, null);
        }

        private void OnChange(object sender, EventArgs e)
        {
            OnDialogPageChanged(sender, e);
            // Only a colour change redraws the preview; the radio buttons only mark the page
            // changed.
            if (sender == cboLineColor)
                UpdatePreview();
        }

        private void OnChangeProps(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;

            // In distorted mode each 3D size changes on its own, so the page is only marked
            // changed and nothing is written back here.
            if (chkDistorted.Checked && (sender == numDepth3D || sender == numWidth3D || sender == numHeight3D))
            {
                OnDialogPageChanged(sender, e);
                return;
            }

            // Stops the two follow-on editor changes below from coming back into this method.
            updatingDialogData = true;
            if (sender == numDepth3D)
            {
                double ratio = 1.0f;
                // Scales the other two sides by the same factor as the changed side. For a stored
                // size x 0.5, y 0.4, z 1.0, changing depth to 0.8 gives a ratio of 2, so width
                // becomes 1.0 and height 2.0.
                ratio = numDepth3D.Value / symbolProperties.Object3DSize.y;
                numWidth3D.Value = numWidth3D.Value * ratio;
                numHeight3D.Value = numHeight3D.Value * ratio;
            }
            else if (sender == numWidth3D)
            {
                double ratio = numWidth3D.Value / symbolProperties.Object3DSize.x;
                numDepth3D.Value = numDepth3D.Value * ratio;
                numHeight3D.Value = numHeight3D.Value * ratio;
            }
            else if (sender == numHeight3D)
            {
                double ratio = numHeight3D.Value / symbolProperties.Object3DSize.z;
                numDepth3D.Value = numDepth3D.Value * ratio;
                numWidth3D.Value = numWidth3D.Value * ratio;
            }
            updatingDialogData = false;
            // Writing back stores the new values in Object3DSize, so the next ratio is taken from
            // them.
            UpdateDialogData(true);
        }

        private void On3DEnabledCheckedChanged(object sender, EventArgs e)
        {
            // UpdateDialogData sets this box from code; the guard keeps that from reloading the
            // object file.
            if (updatingDialogData)
                return;
            // Turning 3D on loads the stored object file again to refresh its size. Turning it off
            // writes back, which sets NoObject3D.
            if (chk3DObjects.Checked)
                OnCatFileObject3DChaned(sender, new FileChangedEventArgs(IOManager.IORegistry[CyFileType.SymbolFile3D].DefaultPaths.GetAbsolutePath(symbolProperties.Object3D)));
            else
                UpdateDialogData(true);
        }
    }
}
