/*
 * Edits an OuterWallProperties object that the dialog framework passes in as page data. It covers
 * the wall's cross-section profile with its width and height, segment settings, an optional
 * foundation and top plate, and three materials with their texture transforms. OnInitDialogPage
 * binds the object and fills the material and texture selectors. UpdateDialogData then copies
 * values between the object and the editors in either direction and enables panels to match their
 * check boxes. The rotate buttons, the profile file selector and the reset handler change the
 * profile directly, push its new size into the editors and signal a page change, and the
 * updatingDialogData flag stops editor changes made during syncing from being treated as user
 * input.
 */
namespace Torvolio.PlugIns.Terrain.PathConstruction
{
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Profile;
    using Torvolio.CaltaRa.Elements.Terrain;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CaltaRa.Model;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Graphics3D;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyGUI.Sketches;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.IO;
    using Infragistics.Win.UltraWinEditors;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Resources;
    using System.Windows.Forms;

    public partial class OuterWallPropertiesPage : CyUserDialogPage
    {
        private IContainer components;
        private NumericEditor heightEditor;
        private GroupBox groupBoxDimensions;
        private Label heightLabel;
        private GroupBox groupBoxFoundation;
        private Label label10;
        private Button rotateLeftButton;
        private Button rotateLeft30Button;
        private Button rotateLeft45Button;
        private Button rotateRight45Button;
        private Button rotateRight30Button;
        private Button rotateRightButton;
        private SketchProfile sketchPad;
        private Label widthLabel;
        private CatalogFileSelector profileFileSelector;
        private Label profileFilenameLabel;
        private Label label2;
        private AECMaterialSelector materialSelector;
        private TextureTransformSelector textureTransformSelector;
        private CheckBox putSegmentsOnSideCheckBox;
        private NumericEditor lengthSideEditor;
        /// <summary>
        /// The property object being edited, taken from base.Data on init or fetched lazily when a
        /// profile file arrives first; while it is null UpdateDialogData reports Invalid.
        /// </summary>
        private OuterWallProperties iOuterWallProps;
        /// <summary>
        /// Fallback segment length for when the stored one is near zero: the stored SegmentLength
        /// if segments were on at init, otherwise OuterWallProperties.DefaultSegmentLength.
        /// </summary>
        private double iSegmentLength;
        private CheckBox withOnlyUnevenSides;
        private GroupBox groupBox1;
        private Label label1;
        private NumericEditor widthEditor;
        private System.Windows.Forms.Panel panel1;
        private Label label3;
        private GroupBox groupBox2;
        private CheckBox userHeightCheckBox;
        private System.Windows.Forms.Panel panel3;
        private NumericEditor topBorderEditor;
        private Label foundationDepthLabel;
        private Label foundationWidthLabel;
        private NumericEditor topHeightEditor;
        private Label topHeightLabel;
        private NumericEditor foundationDepthEditor;
        private GroupBox groupBoxTopPlate;
        private CheckBox planarFoundationCheckBox;
        private System.Windows.Forms.Panel panel2;
        private Label topMaterialLabel;
        private AECMaterialSelector topMaterialSelector;
        private TextureTransformSelector topTextureTransformSelector;
        private NumericEditor foundationWidthEditor;
        private Label topOverhangLabel;
        private CheckBox foundationCheckBox;
        private CheckBox topPlateCheckBox;
        private Label foundationMaterialLabel;
        private AECMaterialSelector foundationMaterialSelector;
        private TextureTransformSelector foundationTransformSelector;
        private CheckBox topPlanarCheckBox;
        private UltraOptionSet ultraOptionSetHeight;
        private NumericEditor topThicknessEditor;
        private Label label4;

        public OuterWallPropertiesPage() : this(false)
        {
        }

        /// <summary>
        /// With preInitialize true only the page size and caption are read from resources and the
        /// controls are not built until PostInitialize; otherwise InitializeComponent runs at once.
        /// On the deferred path nothing that touches a control may run before PostInitialize.
        /// </summary>
        public OuterWallPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                this.preInitialized = true;
                ResourceManager resources = new ResourceManager(typeof(OuterWallPropertiesPage));
                this.preInitSize = (Size) resources.GetObject("$this.Size");
                this.preInitText = resources.GetString("$this.Text");
            }
            else
            {
                this.InitializeComponent();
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

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // If base.Data is not an OuterWallProperties the field stays null and the rest of the
            // setup is skipped.
            this.iOuterWallProps = base.Data as OuterWallProperties;
            if (this.iOuterWallProps != null)
            {
                // Entry 0 goes to the main selector whenever there is at least one material;
                // entries 1 and 2 feed the top plate and foundation selectors only when the list
                // holds exactly three.
                if (this.iOuterWallProps.Materials.Count > 0)
                {
                    this.materialSelector.InitializeSelection(this.iOuterWallProps.Materials, 0);
                }
                if (this.iOuterWallProps.Materials.Count == 3)
                {
                    this.topMaterialSelector.InitializeSelection(this.iOuterWallProps.Materials, 1);
                    this.foundationMaterialSelector.InitializeSelection(this.iOuterWallProps.Materials, 2);
                }
                this.profileFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.Profile];
                this.iSegmentLength = this.iOuterWallProps.WithSegments ? this.iOuterWallProps.SegmentLength : OuterWallProperties.DefaultSegmentLength;
                // The three texture transforms follow the same index order as the materials: 0
                // main, 1 top plate, 2 foundation.
                this.textureTransformSelector.TextureTransform = this.iOuterWallProps.TextureTransformList[0];
                this.topTextureTransformSelector.TextureTransform = this.iOuterWallProps.TextureTransformList[1];
                this.foundationTransformSelector.TextureTransform = this.iOuterWallProps.TextureTransformList[2];
            }
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Moves values both ways: false loads the controls from iOuterWallProps, true writes the
        /// controls back. Setting editor values here can fire change handlers that call back in;
        /// the updatingDialogData flag makes those calls return NoOperation. The flag must be cleared
        /// on every exit path, or later updates will be ignored.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A re-entrant call, such as one from a change handler fired by the editor assignments
            // below, returns Unchanged here and touches nothing.
            if (this.updatingDialogData)
            {
                return UpdateDialogDataResult.Unchanged;
            }
            this.updatingDialogData = true;
            if (this.iOuterWallProps == null)
            {
                // Cleared before leaving so that the next call is not swallowed by the re-entrancy
                // check.
                this.updatingDialogData = false;
                return UpdateDialogDataResult.Invalid;
            }
            UpdateDialogDataResult unchanged;
            if (!updateDialogData)
            {
                // Loading direction, reported as DataChanged. Each assignment here needs a mirror
                // in the saving branch, or a value will be shown but never stored.
                this.heightEditor.Value = this.iOuterWallProps.Height;
                this.widthEditor.Value = this.iOuterWallProps.Width;
                this.putSegmentsOnSideCheckBox.Checked = this.iOuterWallProps.WithSegments;
                // Option index 1 stands for HeightIsMinHeight being true and index 0 for false;
                // the saving branch reads it back the same way.
                this.ultraOptionSetHeight.CheckedIndex = this.iOuterWallProps.HeightIsMinHeight ? 1 : 0;
                this.withOnlyUnevenSides.Checked = this.iOuterWallProps.SegmentsOnlyUneven;
                this.userHeightCheckBox.Checked = this.iOuterWallProps.UserChanged;
                // A stored length within 1E-05 of zero is replaced by iSegmentLength: a stored 0
                // with segments off at init shows DefaultSegmentLength, while a stored 2.5 shows
                // 2.5.
                this.lengthSideEditor.Value = (Util.Abs(this.iOuterWallProps.SegmentLength) > 1E-05) ? this.iOuterWallProps.SegmentLength : this.iSegmentLength;
                this.foundationWidthEditor.Value = this.iOuterWallProps.FoundationWidth;
                this.foundationDepthEditor.Value = this.iOuterWallProps.FoundationDepth;
                // This check box and the top planar one are inverted: checked means
                // FoundationPlanar (or TopSurfacePlanar) is false, and the saving branch inverts
                // them back.
                this.planarFoundationCheckBox.Checked = !this.iOuterWallProps.FoundationPlanar;
                this.foundationCheckBox.Checked = this.iOuterWallProps.WithFoundation;
                this.topPlateCheckBox.Checked = this.iOuterWallProps.WithTopPlate;
                this.topPlanarCheckBox.Checked = !this.iOuterWallProps.TopSurfacePlanar;
                this.topHeightEditor.Value = this.iOuterWallProps.TopPlateHeight;
                this.topBorderEditor.Value = this.iOuterWallProps.TopPlateOverhang;
                this.topThicknessEditor.Value = this.iOuterWallProps.TopPlateThickness;
                unchanged = UpdateDialogDataResult.DataChanged;
            }
            else
            {
                // Saving direction, reported as PropertiesChanged.
                this.iOuterWallProps.Height = this.heightEditor.Value;
                this.iOuterWallProps.Width = this.widthEditor.Value;
                this.iOuterWallProps.SegmentLength = this.lengthSideEditor.Value;
                this.iOuterWallProps.WithSegments = this.putSegmentsOnSideCheckBox.Checked;
                this.iOuterWallProps.HeightIsMinHeight = this.ultraOptionSetHeight.CheckedIndex == 1;
                this.iOuterWallProps.SegmentsOnlyUneven = this.withOnlyUnevenSides.Checked;
                this.iOuterWallProps.UserChanged = this.userHeightCheckBox.Checked;
                this.iOuterWallProps.FoundationDepth = this.foundationDepthEditor.Value;
                this.iOuterWallProps.FoundationWidth = this.foundationWidthEditor.Value;
                this.iOuterWallProps.WithFoundation = this.foundationCheckBox.Checked;
                this.iOuterWallProps.FoundationPlanar = !this.planarFoundationCheckBox.Checked;
                this.iOuterWallProps.WithTopPlate = this.topPlateCheckBox.Checked;
                this.iOuterWallProps.TopPlateHeight = this.topHeightEditor.Value;
                this.iOuterWallProps.TopPlateOverhang = this.topBorderEditor.Value;
                this.iOuterWallProps.TopSurfacePlanar = !this.topPlanarCheckBox.Checked;
                this.iOuterWallProps.TopPlateThickness = this.topThicknessEditor.Value;
                unchanged = UpdateDialogDataResult.PropertiesChanged;
            }
            // Runs after either direction. The sketch shows the current Face, and the segment
            // editor and the foundation and top plate panels are enabled only while their check
            // boxes are ticked.
            this.sketchPad.Profile = this.iOuterWallProps.Face;
            this.lengthSideEditor.Enabled = this.putSegmentsOnSideCheckBox.Checked;
            this.panel2.Enabled = this.foundationCheckBox.Checked;
            this.panel3.Enabled = this.topPlateCheckBox.Checked;
            // When WithSegments is false the segment editor is reset to 0.5 while the flag is
            // still set, so any change handler it fires finds the flag. A later save then stores
            // 0.5 as SegmentLength.
            if (!this.iOuterWallProps.WithSegments)
            {
                this.lengthSideEditor.Value = 0.5;
            }
            this.updatingDialogData = false;
            return unchanged;
        }

        /// <summary>
        /// Only forwards to the base; rotate, the file handler and the reset handler call it to
        /// report that the profile changed.
        /// </summary>
        protected override void OnDialogPageChanged(object sender, EventArgs e)
        {
            base.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Rotates the profile by factor radians about the centre of its bounding box, then shows
        /// the new box in the editors. The box depends on the angle: a 2 by 1 profile turned by π/2
        /// becomes 1 wide and 2 high, and a 1 by 1 square turned by π/4 grows to about 1.414 on
        /// each side. The method does nothing while the page is syncing data.
        /// </summary>
        private void rotate(double factor)
        {
            if (!this.updatingDialogData)
            {
                BBox2 bbox = this.iOuterWallProps.Face.GetBBox();
                this.iOuterWallProps.Face.Rotate(bbox.GetCenter(), factor);
                // The box is measured again after rotating; the earlier box only supplied the
                // pivot.
                bbox = this.iOuterWallProps.Face.GetBBox();
                this.heightEditor.Value = bbox.Height;
                this.widthEditor.Value = bbox.Width;
                this.OnDialogPageChanged(this, null);
            }
        }

        /// <summary>
        /// Loads the profile file chosen in the selector, using the loader that the profile
        /// category registers for the file's extension. A file with no matching ProfileLoader is
        /// ignored.
        /// </summary>
        private void userSelection2_FileChanged(object sender, FileChangedEventArgs e)
        {
            if (!this.updatingDialogData)
            {
                if (this.iOuterWallProps == null)
                {
                    // The handler can fire before OnInitDialogPage has bound the data, so the
                    // object is fetched here as well.
                    this.iOuterWallProps = base.Data as OuterWallProperties;
                }
                if (this.iOuterWallProps != null)
                {
                    IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.Profile];
                    if (category != null)
                    {
                        ProfileLoader loader = category.IORegister.FindLoaderByExtension(e.FileName) as ProfileLoader;
                        if (loader != null)
                        {
                            Profile2 profile = loader.Load(e.FileName) as Profile2;
                            // An existing Face is filled in place, keeping the same Profile2
                            // instance that UpdateDialogData hands to the sketch pad; only a
                            // missing Face gets a new copy.
                            if (this.iOuterWallProps.Face != null)
                            {
                                this.iOuterWallProps.Face?.CopyValuesFrom(profile);
                            }
                            else
                            {
                                this.iOuterWallProps.Face = new Profile2(profile);
                            }
                            // The editors follow the loaded profile's bounding box, so width and
                            // height match the file.
                            BBox2 bbox = this.iOuterWallProps.Face.GetBBox();
                            this.widthEditor.Value = bbox.Width;
                            this.heightEditor.Value = bbox.Height;
                            this.OnDialogPageChanged(sender, e);
                        }
                    }
                }
            }
        }

        private void rotateLeftButton_Click(object sender, EventArgs e)
        {
            // Left buttons pass positive angles of π/2, π/4 and π/6 (90°, 45° and 30°).
            this.rotate(Math.PI / 2.0);
        }

        private void rotateLeft45Button_Click(object sender, EventArgs e)
        {
            this.rotate(Math.PI / 4.0);
        }

        private void rotateLeft30Button_Click(object sender, EventArgs e)
        {
            this.rotate(Math.PI / 6.0);
        }

        private void rotateRightButton_Click(object sender, EventArgs e)
        {
            // Right buttons pass the same angles negated.
            this.rotate(-Math.PI / 2.0);
        }

        private void rotateRight45Button_Click(object sender, EventArgs e)
        {
            this.rotate(-Math.PI / 4.0);
        }

        private void rotateRight30Button_Click(object sender, EventArgs e)
        {
            this.rotate(-Math.PI / 6.0);
        }

        protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            base.OnFinishingDialogPage(sender, e);
        }

        /// <summary>
        /// Second half of the deferred construction, building the controls that the preInitialize
        /// constructor skipped.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            this.InitializeComponent();
        }

        /// <summary>
        /// Scales the profile to the editor sizes by the ratio of each editor value to the stored
        /// dimension. A stored width of 2 with an editor width of 3 gives an x factor of 1.5, and
        /// equal values give 1 and leave that axis unchanged. The stored Width and Height are not
        /// changed here; they take the editor values on the next saving UpdateDialogData.
        /// </summary>
        private void toolResetButton_Click(object sender, EventArgs e)
        {
            double wFactor = this.widthEditor.Value / this.iOuterWallProps.Width;
            double hFactor = this.heightEditor.Value / this.iOuterWallProps.Height;
            this.iOuterWallProps.Face.Scale(new Vector2(wFactor, hFactor));
            this.OnDialogPageChanged(sender, e);
        }
    }
}
