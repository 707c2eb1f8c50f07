/*
 * Edits the shutter, fold and fitting settings of a door or window opening and keeps a 3D preview
 * in step with them. On page init the properties are read from the dialog data, casements are
 * listed, and a preview opening plus a wall strip trimmed around it are built. UpdateDialogData
 * copies values between controls and properties in either direction, guarded by updatingDialogData
 * against re-entry from control events. After a write it refreshes control states, reports any
 * roller-shutter height or support shift through ShutterSupportPropertiesChanged, and redraws the
 * preview. The preview cuts the current opening solid out of a copy of the trimmed wall in the
 * wall's own frame.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    using System;
    using System.Drawing;
    using System.Linq;
    using System.Resources;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.PrilaZo.IO;
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Openings;
    using Torvolio.CaltaRa.Elements.OpeningConstruction;
    using Torvolio.CaltaRa.Elements.Profile;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CyCore;
    using Torvolio.CyVisu.Public;
    using Torvolio.CyVisu.Collections;
    using Torvolio.CySolid;
    using Torvolio.CySolid.Collections;
    using Torvolio.PlugIns.ConstructionalParts;

    public partial class AdditionalOpeningElementsPage : CyUserDialogPage
    {
        /// <summary>
        /// Visual of the preview opening. It is moved into the wall frame so its world x gives the
        /// opening's position along the wall.
        /// </summary>
        private ISceneNode openingNode;
        private AdditionalElementsProperties elementsProps;
        private WindowConstructionProperties constructionProps;
        /// <summary>
        /// The wall hull in wall-local coordinates, trimmed to a strip around the opening.
        /// UpdatePreview cuts a copy of it, so this solid itself stays uncut.
        /// </summary>
        private Solid wallSolid;
        private ISceneNode wallNode;
        private bool previewInitialized;
        private BaseOpening previewOpening;
        /// <summary>
        /// Set by NotifyShutterSupportChanges to the last computed support shift.
        /// </summary>
        private double supportOffset;
        /// <summary>
        /// The preview rotates wall geometry about the z axis by minus this value.
        /// </summary>
        private double wallAngle;
        /// <summary>
        /// Stays false until the first UpdatePreview. After that, each rebuild restores the user's
        /// camera instead of resetting it.
        /// </summary>
        private bool cameraInitialized;
        /// <summary>
        /// Height of the real opening. UpdatePreview uses it to re-centre a preview opening of a
        /// different height.
        /// </summary>
        private double openingHeight;
        private Casement casement;
        private FittingBase fitting;
        /// <summary>
        /// Read-only reference; values are copied into it from the wall's inverse transform.
        /// </summary>
        private readonly Matrix4 wallInverseMatrix = new Matrix4();
        private IMaterialCollection wallMaterials = new MaterialList();
        /// <summary>
        /// Used for the preview solid when the opening has no wall parent.
        /// </summary>
        private double wallThickness = 0.3;

        /// <summary>
        /// Carries an opening height offset and a support offset, both computed by
        /// NotifyShutterSupportChanges.
        /// </summary>
        public event EventHandler ShutterSupportPropertiesChanged;

        public AdditionalOpeningElementsPage() : this(false) {
        }

        /// <summary>
        /// With preInitialize set, only the size and caption are read from resources and no
        /// controls are built. Otherwise the full page is created.
        /// </summary>
        public AdditionalOpeningElementsPage(bool preInitialize) {
            if (preInitialize) {
                preInitialized = true;
                ResourceManager resources = new ResourceManager(typeof(SillPropertiesPage));
                preInitSize = (Size)resources.GetObject("$this.Size");
                preInitText = resources.GetString("$this.Text");
                return;
            }
            InitializePage();
        }

        private void InitializePage() {
            InitializeComponent();
            // The profile file selector must get its category before use, since OnProfileChanged
            // looks up loaders in this same category.
            catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.Profiles];
            tabElements.TabPages.Remove(tabBlinds);
        }

        /// <summary>
        /// Order matters: material and texture controls, then preview objects, then the fold
        /// settings, then control states, and finally casements and fittings. The casement step
        /// needs the WindowConstructionProperties found in the dialog data.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e) {
            base.OnInitDialogPage(sender, e);
            elementsProps = Data as AdditionalElementsProperties;
            if (elementsProps != null) {
                // An empty material list leaves the shutter material selector uninitialised.
                if (elementsProps.Materials.Count > 0) {
                    aecMaterialSelector.InitializeSelection(elementsProps.Materials, elementsProps.ShutterMaterial);
                }
                textureTransformSelector.TextureTransform = elementsProps.LintelTextureTransform;
                InitPreviewObjects();
                BaseOpening opening = elementsProps.Parent as BaseOpening;
                if (opening != null) {
                    openingHeight = opening.Height;
                }
                // The fittings tab is shown only when the parent is a window construction.
                tabFittings.Visible = opening is BaseWindowConstruction;
                sketchProfile.Profile = elementsProps.FoldProps.Profile;
                // Overrides the designer minimum of -1 so fold width and depth stay positive.
                numFoldDepth.MinValue = 0.001;
                numFoldWidth.MinValue = 0.001;
                aecMaterialSelectorFold.InitializeSelection(elementsProps.Materials, (IAECMaterial)elementsProps.FoldProps.Material);
                textureTransformSelectorFold.TextureTransform = elementsProps.FoldProps.TextureTransform;
                UpdateControlStates();
            }
            // Each pass overwrites constructionProps, so it ends null when no data object is
            // WindowConstructionProperties.
            foreach (object dataObject in Data.DialogDataObjects) {
                constructionProps = dataObject as WindowConstructionProperties;
                if (constructionProps != null) {
                    break;
                }
            }
            if (constructionProps != null) {
                FillCasements();
                fileSelFittings.FileTypeCategory = IOManager.IOCategories[AECCategoryType.Fittings];
                // With no casement, the null-conditional comparison is false and the selector gets
                // null.
                fileSelFittings.File = casement?.Fittings.Count > 0 ? casement?.Fittings[0].FitmentFile : null;
            } else {
                tabFittings.Enabled = false;
            }
            fileSelShutters.FileTypeCategory = IOManager.IOCategories[AECCategoryType.Shutters];
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Chooses a casement and fills the combo box. The first casement is taken unless it opens
        /// first is false and there are more. In that case all names are listed and the last
        /// casement that opens first wins. Example: A (no), B (yes), C (yes) gives C at index 2. If
        /// A opens first, only A is listed.
        /// </summary>
        private void FillCasements() {
            cboCasement.Items.Clear();
            if (constructionProps != null && constructionProps.Construction.Casements.Count > 0) {
                var casements = constructionProps.Construction.Casements;
                casement = casements[0];
                cboCasement.Items.Add(casement.Name);
                if (!casement.OpensFirst && casements.Count > 1) {
                    for (int i = 1; i < casements.Count; i++) {
                        cboCasement.Items.Add(casements[i].Name);
                        if (casements[i].OpensFirst) {
                            casement = casements[i];
                        }
                    }
                }
                // Setting SelectedIndex and Checked below raises their change handlers, and the
                // flag makes those handlers return early.
                updatingDialogData = true;
                try {
                    cboCasement.SelectedIndex = casements.IndexOf(casement);
                    if (casement != null && casement.Fittings.Count > 0) {
                        fitting = casement.Fittings[0];
                    }
                    chkUseFittings.Checked = casement != null && casement.Fittings.Count > 0;
                    // The fitting preview loads the fitment file only if it exists on disk.
                    // Otherwise the preview is only redrawn empty.
                    if (fitting != null && System.IO.File.Exists(fitting.FitmentFile)) {
                        previewFittings.AddObject(fitting.FitmentFile);
                    }
                    previewFittings.Redraw();
                    previewFittings.ShowAll();
                } finally {
                    updatingDialogData = false;
                }
            }
        }

        /// <summary>
        /// Creates the preview opening once, choosing door, window or window construction from
        /// BaseObjectType. Later calls reapply the dialog data with a refresh reason. When the real
        /// opening sits in a wall, this also builds the trimmed wall solid and redraws.
        /// </summary>
        private void InitPreviewObjects() {
            BaseOpening opening = elementsProps.Parent as BaseOpening;
            if (previewOpening == null) {
                if (elementsProps.BaseObjectType == typeof(BaseDoor)) {
                    previewOpening = new BaseDoor(null, null, opening?.Transformation, Vector3.unitY, Data.DialogDataObjects, true);
                } else if (elementsProps.BaseObjectType == typeof(BaseWindow)) {
                    previewOpening = new BaseWindow(null, null, opening?.Transformation, Vector3.unitY, Data.DialogDataObjects, true);
                } else {
                    previewOpening = new BaseWindowConstruction(null, null, opening?.Transformation, Vector3.unitY, Data.DialogDataObjects, true);
                }
            } else {
                CyDialogChangeEventArgs changeArgs = new CyDialogChangeEventArgs(DialogChangeReason.Refresh, new EventArgs());
                previewOpening.ApplyDataToObject(Data.DialogDataObjects, changeArgs);
            }
            previewInitialized = true;
            if (opening != null) {
                previewOpening.RefNormal.CopyValuesFrom(opening.RefNormal);
                // Example: an opening depth of 0.30 limits the offset to between -0.15 and 0.15.
                numOffsetDepth.MaxValue = opening.Depth / 2d;
                numOffsetDepth.MinValue = -opening.Depth / 2d;
                opening.GetVisualizationObject();
                openingNode = previewOpening.GetVisualizationObject();
                BaseWall wall = opening.Parent as BaseWall;
                if (wall != null) {
                    Vector3 translation = new Vector3();
                    Vector3 scale = new Vector3();
                    Vector3 rotation = new Vector3();
                    Vector3 shear = new Vector3();
                    // Only rotation.z is used, combined with the centre line angle to get
                    // wallAngle.
                    Matrix4.Decompose(wall.Transformation.Matrix, translation, scale, rotation, shear);
                    wallThickness = wall.Thickness;
                    wallAngle = -wall.CenterLine.Angle - rotation.z;
                    wallMaterials = wall.VisualizationMaterials;
                    // The opening node is moved into the wall frame and turned so the wall runs
                    // along x, making its x position comparable with the cut boxes below.
                    openingNode.TransformControl.SetTransform(wall.Transformation.Matrix.Inverse());
                    openingNode.TransformControl.Rotate(Vector3.zeroVector, Vector3.unitZ, -wallAngle);
                    wallInverseMatrix.CopyValuesFrom(wall.Transformation.Matrix.Inverse());
                    // Example: a width of 1.0 gives a margin of 1.2, so the left cut starts 1.2 +
                    // 0.5 = 1.7 to the left of the opening centre.
                    double margin = opening.Width + 0.2;
                    wallSolid = new Solid(wall.HullSolid);
                    Solid leftCut = new Solid();
                    Poly3 outline = new Poly3();
                    wallSolid.Transform(wall.Transformation.Matrix.Inverse());
                    wallSolid.Rotate(Vector3.zeroVector, Vector3.unitZ, -wallAngle);
                    double leftX = openingNode.GetWorldPosition().x - margin - opening.Width / 2d;
                    // The rectangle lies at the wall's back face, runs one wall length outward and
                    // spans five wall heights up and down, so the cut covers the whole wall
                    // height.
                    outline.Points.Add(new Vector3(leftX, -wall.Thickness / 2d, -wall.Height * 5d));
                    outline.Points.Add(new Vector3(leftX - wall.Length, -wall.Thickness / 2d, -wall.Height * 5d));
                    outline.Points.Add(new Vector3(leftX - wall.Length, -wall.Thickness / 2d, wall.Height * 5d));
                    outline.Points.Add(new Vector3(leftX, -wall.Thickness / 2d, wall.Height * 5d));
                    outline.Closed = true;
                    // Sweeping 2 times the thickness along y, from -t/2 to 1.5t, goes right
                    // through the wall.
                    leftCut.Sweep(outline, new Vector3(0d, wall.Thickness * 2d, 0d));
                    SolidCollList solids = new SolidCollList();
                    solids.Add(leftCut);
                    solids.Add(wallSolid);
                    wallSolid.Difference(leftCut);
                    leftCut.Dispose();
                    outline.Points.Clear();
                    double rightX = openingNode.GetWorldPosition().x + margin + opening.Width / 2d;
                    outline.Points.Add(new Vector3(rightX, -wall.Thickness / 2d, -wall.Height * 5d));
                    outline.Points.Add(new Vector3(rightX + wall.Length, -wall.Thickness / 2d, -wall.Height * 5d));
                    outline.Points.Add(new Vector3(rightX + wall.Length, -wall.Thickness / 2d, wall.Height * 5d));
                    outline.Points.Add(new Vector3(rightX, -wall.Thickness / 2d, wall.Height * 5d));
                    outline.Closed = true;
                    // The right rectangle mirrors the left one, so its points wind the other way.
                    // Reverting restores the same winding before the sweep.
                    outline.Revert();
                    Solid rightCut = new Solid();
                    rightCut.Sweep(outline, new Vector3(0d, wall.Thickness * 2d, 0d));
                    wallSolid.Difference(rightCut);
                    rightCut.Dispose();
                    UpdatePreview();
                }
            }
        }

        /// <summary>
        /// With updateDialogData true, control values go into the properties and DataUpdated is
        /// returned. Otherwise the properties are shown in the controls and ControlsUpdated is
        /// returned. A re-entrant call returns None, and a call without properties returns Failed.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData) {
            if (updatingDialogData) {
                return UpdateDialogDataResult.None;
            }
            if (elementsProps == null) {
                return UpdateDialogDataResult.Failed;
            }
            updatingDialogData = true;
            UpdateDialogDataResult result;
            if (updateDialogData) {
                // These old values let NotifyShutterSupportChanges work out how the height,
                // leave-height or type change shifts things.
                double oldHeight = elementsProps.Height;
                bool oldLeaveHeight = elementsProps.LeaveHeight;
                ShutterType oldShutterType = elementsProps.ShutterType;
                elementsProps.Height = numHeight.Value;
                elementsProps.Depth = numDepth.Value;
                elementsProps.LeaveHeight = chkLeaveHeight.Checked;
                // The overlap is stored under the shutter type read before optShutterType is
                // applied, because that is the type whose values the editors show.
                if (elementsProps.ShutterType == ShutterType.Porch) {
                    elementsProps.OverlapPorch.x = numOverlap.Value;
                    elementsProps.OverlapPorch.y = numOverlapRight.Value;
                } else {
                    elementsProps.Overlap.x = numOverlap.Value;
                    elementsProps.Overlap.y = numOverlapRight.Value;
                }
                switch (optShutterType.CheckedIndex) {
                case 0:
                    elementsProps.ShutterType = ShutterType.RollerShutter;
                    break;
                case 1:
                    elementsProps.ShutterType = ShutterType.Porch;
                    break;
                case 2:
                    elementsProps.ShutterType = ShutterType.Simple;
                    break;
                case 3:
                    elementsProps.ShutterType = ShutterType.None;
                    break;
                }
                if (elementsProps.ShutterType == ShutterType.RollerShutter) {
                    // 0.001 in the box stands for zero. Example: 0.001 is stored as 0, while 0.002
                    // is kept as 0.002.
                    elementsProps.OffsetDepth = Math.Abs(numOffsetDepth.Value - 0.001) < 1e-05 ? 0d : numOffsetDepth.Value;
                } else {
                    elementsProps.OffsetDepth = numOffsetDepth.Value;
                }
                // The file selector still shows the previous type's file, so it is stored only
                // when the type stayed the same.
                if (oldShutterType == elementsProps.ShutterType) {
                    if (elementsProps.ShutterType == ShutterType.Porch) {
                        elementsProps.ShutterFilePorch = fileSelShutters.File;
                    } else if (elementsProps.ShutterType == ShutterType.RollerShutter) {
                        elementsProps.ShutterFile = fileSelShutters.File;
                    }
                }
                if (fitting != null) {
                    fitting.FitmentFile = fileSelFittings.File;
                    // The box shows a height measured from the contour's vertical origin, while
                    // the fitting stores it relative to the casement contour's centre. Example:
                    // 1.05 with a centre at 0.60 stores 0.45.
                    fitting.Offset.y = numFittingOffset.Value - casement.Shape.Contour.GetCenter().y;
                    casement.Hinge = optFittingPos.CheckedIndex == 1 ? HingePlacement.Left : HingePlacement.Right;
                }
                // The checkbox is the inverse of ScaleShutterObject.
                elementsProps.ScaleShutterObject = !chkScaleObject.Checked;
                elementsProps.FoldProps.Create = chkBuildFold.Checked;
                elementsProps.FoldProps.Width = numFoldWidth.Value;
                elementsProps.FoldProps.Depth = numFoldDepth.Value;
                BBox2 profileBounds = elementsProps.FoldProps.Profile.GetBBox();
                // A new width is applied by scaling the profile about its bounds. Example: bounds
                // 0.05 wide and 0.10 entered give scaleX = 2. A difference of 1e-05 or less leaves
                // the factor at 1.
                double scaleX = Math.Abs(numFoldWidth.Value - profileBounds.Width) > 1e-05 ? numFoldWidth.Value / profileBounds.Width : 1d;
                double scaleY = Math.Abs(numFoldDepth.Value - profileBounds.Height) > 1e-05 ? numFoldDepth.Value / profileBounds.Height : 1d;
                elementsProps.FoldProps.Profile.Scale(scaleX, scaleY);
                elementsProps.FoldProps.Overlap = numFoldOverlap.Value;
                elementsProps.FoldProps.IsRotating = chkFoldRotary.Checked;
                // Control states are refreshed before the support event and the preview, so all
                // three work from the new shutter type.
                UpdateControlStates();
                NotifyShutterSupportChanges(oldHeight, oldLeaveHeight, oldShutterType);
                UpdatePreview();
                result = UpdateDialogDataResult.DataUpdated;
            } else {
                pick3DObject.Path = elementsProps.ShutterType == ShutterType.Porch ? elementsProps.ShutterFilePorch : elementsProps.ShutterFile;
                // This is the reverse of the index-to-type mapping above.
                optShutterType.CheckedIndex = elementsProps.ShutterType == ShutterType.None ? 3 : elementsProps.ShutterType == ShutterType.Simple ? 2 : elementsProps.ShutterType == ShutterType.Porch ? 1 : 0;
                if (constructionProps != null && casement != null) {
                    optFittingPos.CheckedIndex = casement.Hinge == HingePlacement.Right ? 0 : 1;
                }
                numOverlap.Value = elementsProps.ShutterType == ShutterType.Porch ? elementsProps.OverlapPorch.x : elementsProps.Overlap.x;
                numOverlapRight.Value = elementsProps.ShutterType == ShutterType.Porch ? elementsProps.OverlapPorch.y : elementsProps.Overlap.y;
                numHeight.Value = elementsProps.Height;
                numDepth.Value = elementsProps.Depth;
                chkLeaveHeight.Checked = elementsProps.LeaveHeight;
                // A zero roller-shutter offset is shown as the 0.001 marker that the write path
                // turns back into 0.
                if (elementsProps.ShutterType == ShutterType.RollerShutter && Math.Abs(elementsProps.OffsetDepth) < 1e-05) {
                    numOffsetDepth.Value = 0.001;
                } else {
                    numOffsetDepth.Value = elementsProps.OffsetDepth;
                }
                chkBuildFold.Checked = elementsProps.FoldProps.Create;
                numFoldWidth.Value = elementsProps.FoldProps.Width;
                numFoldDepth.Value = elementsProps.FoldProps.Depth;
                numFoldOverlap.Value = elementsProps.FoldProps.Overlap;
                chkFoldRotary.Checked = elementsProps.FoldProps.IsRotating;
                if (fitting != null) {
                    fileSelFittings.File = fitting.FitmentFile;
                    // This is the reverse of the write path: the stored offset plus the contour
                    // centre y.
                    numFittingOffset.Value = fitting.Offset.y + casement.Shape.Contour.GetCenter().y;
                }
                chkScaleObject.Checked = !elementsProps.ScaleShutterObject;
                fileSelShutters.File = elementsProps.ShutterType == ShutterType.Porch ? elementsProps.ShutterFilePorch : elementsProps.ShutterFile;
                result = UpdateDialogDataResult.ControlsUpdated;
            }
            updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Does nothing unless a roller shutter was chosen before or after. Otherwise it computes
        /// height and support offsets and raises ShutterSupportPropertiesChanged when either
        /// exceeds 1e-05.
        /// </summary>
        private void NotifyShutterSupportChanges(double oldHeight, bool oldLeaveHeight, ShutterType oldShutterType) {
            if (oldShutterType != ShutterType.RollerShutter && elementsProps.ShutterType != ShutterType.RollerShutter) {
                return;
            }
            supportOffset = 0d;
            double heightOffset = 0d;
            if (oldShutterType == ShutterType.RollerShutter || elementsProps.ShutterType == ShutterType.RollerShutter) {
                if (Math.Abs(oldHeight - elementsProps.Height) > 1e-05) {
                    // With LeaveHeight set, a height change moves the support. Otherwise it
                    // changes the opening height. Example: 0.25 to 0.30 gives a support offset of
                    // 0.05, or an opening height offset of -0.05.
                    if (oldLeaveHeight) {
                        supportOffset = elementsProps.Height - oldHeight;
                    } else {
                        heightOffset = oldHeight - elementsProps.Height;
                    }
                } else if (oldLeaveHeight != elementsProps.LeaveHeight) {
                    // Toggling leave-height with an unchanged height of 0.25: turning it off gives
                    // both offsets -0.25, and turning it on gives both +0.25.
                    if (oldLeaveHeight) {
                        heightOffset = -elementsProps.Height;
                        supportOffset = heightOffset;
                    } else {
                        heightOffset = elementsProps.Height;
                        supportOffset = elementsProps.Height;
                    }
                } else if (elementsProps.ShutterType != oldShutterType) {
                    // Leaving a roller shutter gives back its old height, as opening height or as
                    // support shift depending on the old leave-height. Switching to one takes the
                    // new height, as a positive support shift or a negative height offset.
                    if (oldShutterType == ShutterType.RollerShutter) {
                        if (!oldLeaveHeight) {
                            heightOffset = oldHeight;
                        }
                        if (oldLeaveHeight) {
                            supportOffset = -oldHeight;
                        }
                    } else if (elementsProps.LeaveHeight) {
                        supportOffset = elementsProps.Height;
                    } else {
                        heightOffset = -elementsProps.Height;
                    }
                }
                if (Math.Abs(heightOffset) > 1e-05 || Math.Abs(supportOffset) > 1e-05) {
                    ShutterSupportPropertiesChanged?.Invoke(this, new BaseOpeningPropertyChangedEventArgs(heightOffset, supportOffset));
                }
            }
        }

        /// <summary>
        /// Saves and restores the guard flag rather than clearing it. This keeps the guard on when
        /// called from UpdateDialogData, while the file selectors and sketch are set without
        /// writing back.
        /// </summary>
        private void UpdateControlStates() {
            bool wasUpdating = updatingDialogData;
            updatingDialogData = true;
            numOverlap.Enabled = !(elementsProps.ShutterType == ShutterType.RollerShutter);
            numOverlapRight.Enabled = !(elementsProps.ShutterType == ShutterType.RollerShutter);
            chkLeaveHeight.Enabled = elementsProps.ShutterType == ShutterType.RollerShutter;
            // The material and texture controls apply only to simple shutters, and the 3D object
            // picker only to porch and roller shutters.
            lblMaterial.Enabled = elementsProps.ShutterType == ShutterType.Simple;
            aecMaterialSelector.Enabled = elementsProps.ShutterType == ShutterType.Simple;
            textureTransformSelector.Enabled = elementsProps.ShutterType == ShutterType.Simple;
            lbl3DObject.Enabled = elementsProps.ShutterType == ShutterType.Porch || elementsProps.ShutterType == ShutterType.RollerShutter;
            pick3DObject.Enabled = elementsProps.ShutterType == ShutterType.Porch || elementsProps.ShutterType == ShutterType.RollerShutter;
            fileSelShutters.File = elementsProps.ShutterType == ShutterType.Porch ? elementsProps.ShutterFilePorch : elementsProps.ShutterFile;
            if (elementsProps.ShutterType == ShutterType.Porch) {
                fileSelShutters.File = elementsProps.ShutterFilePorch;
            } else if (elementsProps.ShutterType == ShutterType.RollerShutter) {
                fileSelShutters.File = elementsProps.ShutterFile;
            }
            if (elementsProps.ShutterType == ShutterType.Porch) {
                pick3DObject.Path = elementsProps.ShutterFilePorch;
            } else if (elementsProps.ShutterType != ShutterType.Simple) {
                pick3DObject.Path = elementsProps.ShutterFile;
            }
            sketchProfile.Profile = elementsProps.FoldProps?.Profile;
            updatingDialogData = wasUpdating;
        }

        /// <summary>
        /// Rebuilds the whole preview scene. The opening visual is placed in the wall frame, and a
        /// copy of the trimmed wall is drawn with the opening solid cut out. The camera is restored
        /// afterwards so the user's view survives each rebuild.
        /// </summary>
        private void UpdatePreview() {
            if (!previewInitialized) {
                InitPreviewObjects();
            }
            // InitPreviewObjects may not have finished setting up the preview, for example when
            // elementsProps is missing.
            if (!previewInitialized) {
                return;
            }
            // The camera state is copied before ClearScene so it can be restored afterwards.
            double phi = preview.Camera.Phi;
            double psi = preview.Camera.Psi;
            Vector3 position = new Vector3(preview.Camera.Position);
            Vector3 target = new Vector3(preview.Camera.Target);
            Vector3 direction = new Vector3(preview.Camera.Direction);
            double fieldOfView = preview.Camera.FieldOfView;
            preview.ClearScene();
            ISceneNode openingVisual;
            double parapetHeight, heightOffset;
            if (previewOpening == null) {
                Transform3D transform = new Transform3D();
                transform.Matrix.CopyValuesFrom(wallInverseMatrix);
                previewOpening = new BaseWindowConstruction(null, null, new Transform3D(transform), Vector3.negativeUnitY, Data.DialogDataObjects, true);
            } else {
                CyDialogChangeEventArgs changeArgs = new CyDialogChangeEventArgs(DialogChangeReason.Refresh, new EventArgs());
                previewOpening.ApplyDataToObject(Data.DialogDataObjects, changeArgs);
            }
            openingVisual = previewOpening.CreateVisualizationObject();
            openingVisual.TransformControl.SetTransform(wallInverseMatrix);
            openingVisual.TransformControl.Rotate(Vector3.zeroVector, Vector3.unitZ, -wallAngle);
            parapetHeight = 0d;
            heightOffset = 0d;
            // Recentres vertically when the preview opening's height differs from the real
            // opening, whose centre the preview keeps. Example: 1.40 against 1.20 gives an upward
            // shift of 0.10, so the bottom stays at the parapet height like the cut below.
            heightOffset -= (previewOpening.Height - openingHeight) / 2d;
            // The parapet height comes from whichever property set matches the preview opening's
            // concrete type. Any other type leaves it at 0.
            if (previewOpening is BaseWindowConstruction) {
                parapetHeight += (previewOpening as BaseWindowConstruction).WindowProps.ParapetHeight;
            } else if (previewOpening is BaseWindow) {
                parapetHeight += (previewOpening as BaseWindow).WindowProps.ParapetHeight;
            } else if (previewOpening is BaseHole) {
                parapetHeight += (previewOpening as BaseHole).HoleProps.ParapetHeight;
            } else if (previewOpening is BaseDoor) {
                parapetHeight += (previewOpening as BaseDoor).DoorProps.ParapetHeight;
            }
            openingVisual.TransformControl.MoveBy(0d, 0d, -heightOffset);
            preview.Scene.AddObject(openingVisual);
            if (previewOpening != null) {
                SolidCollList solids = new SolidCollList();
                double height = elementsProps.ShutterType == ShutterType.RollerShutter && chkLeaveHeight.Checked ? previewOpening.Height : previewOpening.Height;
                if (wallSolid != null) {
                    // The opening solid is lifted so its lowest point sits at the parapet height.
                    // Example: a minimum z of 0.4 and a parapet of 0.9 move it up by 0.5.
                    Solid openingSolid = previewOpening.CreatePreviewSolid(previewOpening, false, height, wallThickness, elementsProps);
                    openingSolid.Transform(wallInverseMatrix);
                    openingSolid.Rotate(Vector3.zeroVector, Vector3.unitZ, -wallAngle);
                    IBounds bounds = openingSolid.GetBounds();
                    openingSolid.Translate(0d, 0d, -bounds.BoxMin.z + parapetHeight);
                    // Cutting a copy keeps wallSolid uncut for the next update.
                    Solid cutWall = new Solid(wallSolid);
                    solids.Add(cutWall);
                    solids.Add(openingSolid);
                    cutWall.Difference(openingSolid);
                    openingSolid.Dispose();
                    MaterialList materials = new MaterialList();
                    // Each update builds the wall node from fresh clones of the wall's
                    // visualization materials.
                    foreach (IMaterial material in wallMaterials) {
                        materials.Add(material.Clone(true));
                    }
                    wallNode = cutWall.VisualizationObject(materials);
                    cutWall.Dispose();
                    // The root material gets transparency 0.1 and each child material 0.6, so the
                    // opening stays visible through the wall.
                    if (wallNode.Material != null) {
                        wallNode.Material.Transparency = 0.1;
                    }
                    for (int i = 0; i < wallNode.ChildCount; i++) {
                        ISceneNode child = wallNode.GetChild(i);
                        if (child.Material != null) {
                            child.Material.Transparency = 0.6;
                        }
                    }
                    preview.Scene.AddObject(wallNode);
                }
                preview.ShowAll();
            }
            preview.ShowAll();
            // On the first draw the camera is set to phi and psi 0. Later draws restore the saved
            // view.
            if (cameraInitialized) {
                preview.Camera.Phi = phi;
                preview.Camera.Psi = psi;
                preview.Camera.Position.CopyValuesFrom(position);
                preview.Camera.Target.CopyValuesFrom(target);
                preview.Camera.Direction.CopyValuesFrom(direction);
                preview.Camera.FieldOfView = fieldOfView;
            } else {
                preview.Camera.Phi = 0d;
                preview.Camera.Psi = 0d;
            }
            preview.Redraw();
            cameraInitialized = true;
        }

        private void OnChangedSettings(object sender, EventArgs e) {
            OnDialogPageChanged(sender, e);
        }

        private void OnShutterTypeChanged(object sender, EventArgs e) {
            OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Without a parent opening, only the preview objects are rebuilt, and only when window
        /// construction data exists. Otherwise the preview is redrawn. The hinge option is then
        /// synced from the selected casement.
        /// </summary>
        public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea) {
            if (elementsProps.Parent == null) {
                if (constructionProps != null) {
                    InitPreviewObjects();
                }
            } else {
                UpdatePreview();
            }
            if (casement != null) {
                optFittingPos.CheckedIndex = casement.Hinge == HingePlacement.Left ? 1 : 0;
            }
        }

        private void OnChangedGeometry(object sender, EventArgs e) {
            UpdatePreview();
        }

        /// <summary>
        /// Updates the first OpeningHandle straight away, using the same centre-relative offset as
        /// UpdateDialogData, then redraws the preview.
        /// </summary>
        private void OnFittingOffsetChanged(object sender, EventArgs e) {
            if (casement != null) {
                OpeningHandle handle = casement.Fittings.OfType<OpeningHandle>().FirstOrDefault();
                if (handle != null) {
                    handle.Offset.y = numFittingOffset.Value - casement.Shape.Contour.GetCenter().y;
                }
            }
            UpdatePreview();
        }

        /// <summary>
        /// Reloads the fitting preview from the selector's current file, but only while a fitting
        /// exists.
        /// </summary>
        private void OnFittingevChanged(object sender, FileChangedEventArgs e) {
            previewFittings.ClearScene();
            if (fitting != null) {
                previewFittings.AddObject(fileSelFittings.File);
            }
            previewFittings.Redraw();
            previewFittings.ShowAll();
            OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Removes all fittings from the selected casement. If the box is checked, it adds a new
        /// handle that uses the selected file, or the handle's own file when none is selected, and
        /// shows that file in the selector and preview.
        /// </summary>
        private void OnUseFittingsChanged(object sender, EventArgs e) {
            if (updatingDialogData) {
                return;
            }
            casement.Fittings.Clear();
            if (chkUseFittings.Checked) {
                fitting = new OpeningHandle(casement);
                numFittingOffset.Value = fitting.Offset.y + casement.Shape.Contour.GetCenter().y;
                fitting.FitmentFile = fileSelFittings.File ?? fitting.FitmentFile;
                if (fileSelFittings.File == null) {
                    fileSelFittings.File = fitting.FitmentFile;
                    // Passes null event args; the handler does not read them apart from handing
                    // them on to OnDialogPageChanged.
                    OnFittingevChanged(sender, null);
                }
                if (!casement.Fittings.Contains(fitting)) {
                    casement.Fittings.Add(fitting);
                }
            } else {
                casement.Fittings.Remove(fitting);
            }
            UpdatePreview();
        }

        private void OnFoldChangedSettings(object sender, EventArgs e) {
        }

        /// <summary>
        /// Loads a profile file through the loader registered for its extension. The result is
        /// copied into the existing fold profile object, so the sketch keeps showing the same
        /// instance. The origin and size boxes are then refreshed.
        /// </summary>
        private void OnProfileChanged(object sender, FileChangedEventArgs e) {
            Profile2 profile = elementsProps.FoldProps?.Profile;
            if (updatingDialogData || profile == null) {
                return;
            }
            IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.Profiles];
            if (category != null) {
                ProfileLoader loader = category.IORegister.FindLoaderByExtension(e.FileName) as ProfileLoader;
                if (loader != null) {
                    elementsProps.FoldProps.Profile.CopyValuesFrom(loader.Load(e.FileName) as Profile2);
                    numOriginX.Value = profile.origin.x;
                    numOriginY.Value = profile.origin.y;
                    BBox2 bounds = profile.GetBBox();
                    numWidth.Value = bounds.Width;
                    numericEditor1.Value = bounds.Height;
                    OnDialogPageChanged(sender, e);
                }
            }
        }

        /// <summary>
        /// Left buttons rotate by a positive angle and right buttons by a negative one. π/6 is the
        /// default and also covers btnRotLeft30. The profile turns in place about its bounding-box
        /// centre.
        /// </summary>
        private void OnRotate(object sender, EventArgs e) {
            double angle = Math.PI / 6d;
            if (sender == btnRotLeft45) {
                angle = Math.PI / 4d;
            } else if (sender == btnRotLeft90) {
                angle = Math.PI / 2d;
            } else if (sender == btnRotRight30) {
                angle = -Math.PI / 6d;
            } else if (sender == btnRotRight45) {
                angle = -Math.PI / 4d;
            } else if (sender == btnRotRight90) {
                angle = -Math.PI / 2d;
            }
            // The angle is worked out first, but nothing is rotated while the guard is on or no
            // fold settings exist.
            if (updatingDialogData || elementsProps.FoldProps == null) {
                return;
            }
            BBox2 bounds = elementsProps.FoldProps.Profile.GetBBox();
            elementsProps.FoldProps.Profile.Rotate(bounds.GetCenter(), angle);
            numOriginX.Value = elementsProps.FoldProps.Profile.origin.x;
            numOriginY.Value = elementsProps.FoldProps.Profile.origin.y;
            OnDialogPageChanged(this, null);
        }

        private void OnCasementIndexChanged(object sender, EventArgs e) {
            if (updatingDialogData) {
                return;
            }
            // Relies on the combo box item order matching the casement list, as FillCasements
            // builds it.
            casement = constructionProps.Construction.Casements[cboCasement.SelectedIndex];
            fitting = casement.Fittings.Count > 0 ? casement.Fittings[0] : null;
            updatingDialogData = true;
            // The guard keeps OnUseFittingsChanged from clearing the new casement's fittings when
            // this box changes.
            chkUseFittings.Checked = casement.Fittings.Count > 0;
            if (fitting != null) {
                fileSelFittings.File = fitting.FitmentFile;
                numFittingOffset.Value = fitting.Offset.y + casement.Shape.Contour.GetCenter().y;
            }
            updatingDialogData = false;
            OnDialogPageChanged(this, null);
        }

        /// <summary>
        /// Only marks the page as changed. UpdateDialogData reads the option and sets the hinge.
        /// </summary>
        private void OnCasementChanged(object sender, EventArgs e) {
            OnDialogPageChanged(this, null);
        }

        /// <summary>
        /// The chosen file goes straight into the file property for the current type. Simple and
        /// none types store nothing but still mark the page as changed.
        /// </summary>
        private void OnShutterFileChanged(object sender, FileChangedEventArgs e) {
            if (elementsProps.ShutterType == ShutterType.Porch) {
                elementsProps.ShutterFilePorch = fileSelShutters.File;
            } else if (elementsProps.ShutterType == ShutterType.RollerShutter) {
                elementsProps.ShutterFile = fileSelShutters.File;
            }
            OnDialogPageChanged(this, null);
        }
    }
}
