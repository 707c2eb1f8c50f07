/*
 * Inserts a rectangular grid of solar panels onto a roof crease in a single step. The constructor
 * restores the counts, gaps and clip flag from the user configuration, falling back to the preset
 * configuration. Initialize must run next: it builds the panel properties from the model file,
 * creates the prototype panel used as the cursoring object, then creates the cursor and options
 * control. While the pointer moves, UpdateCursor draws the grid outline and, with clipping on,
 * records each cell's box in matrixState. TransferPoint then clones the prototype into every cell
 * that is still kept and inserts the clones under one undo entry. OnDeactivate saves the options
 * back under the same keys.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using BBox3 = Torvolio.CyMath.Geo3D.BBox3;
using CyUtil = Torvolio.PrilaZo;
using CyAEC = Torvolio.CaltaRa;

namespace Torvolio.PlugIns.RoofConstruction.RoofPanels
{
    public class PanelMatrixTool : RoofElementTool, IFileBasedTool
    {
        #region "Object model"

        /// <summary>
        /// Default grid of 5 by 3 panels with no gaps. The configuration can replace these values.
        /// </summary>
        private int countX = 5;
        private int countY = 3;
        private double distanceX;
        private double distanceY;
        private bool clipAtCrease = true;

        #endregion


        #region "Construction and initialization"

        /// <summary>
        /// A value that is missing from the configuration keeps its current default. If an
        /// exception occurs, it is logged and any values already read stay in place.
        /// </summary>
        public PanelMatrixTool(Document doc, BFoil foil) :
            base(doc, foil, CyAEC.ResourceHelper.GetString("strSolarPanelPlural"), null, ExclusiveMode.Off, 1)
        {
            CyUtil.Configuration.CyConfigCategory configCategory = null;
            try
            {
                configCategory = GlobalConfig.UserConfig.Categories[categoryName, false];
                if (configCategory == null)
                    configCategory = GlobalConfig.PresetConfig.Categories[categoryName, false];
                if (configCategory == null)
                    return;

                countX = configCategory.GetValue("countX", countX);
                countY = configCategory.GetValue("countY", countY);

                distanceX = configCategory.GetValue("distanceX", distanceX);
                distanceY = configCategory.GetValue("distanceY", distanceY);

                // Unlike the other keys, the fallback here is a literal true rather than the
                // field's current value.
                clipAtCrease = configCategory.GetValue("clipAtCrease", true);
            }
            catch (Exception ex)
            {
                CyUtil.Logging.Log(this, $"PanelMatrixTool: categoryName = {categoryName}");
                if (configCategory != null)
                    CyUtil.Logging.Log(this, $"PanelMatrixTool: configCategory = {configCategory.ItemName}");
                CyUtil.Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Collects the solar panel properties, adding a default set if there is none. It then
        /// measures the model file to fill in size and panel data, and creates the prototype panel,
        /// cursor and options control in that order.
        /// </summary>
        public void Initialize(string fileName)
        {
            properties = CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarPanel));
            if (properties.Count == 0) properties.Add(new BaseSolarPanelProperties());

            var props = properties.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseSolarPanelProperties;
            if (props == null)
                return;

            // An explicitly passed file always resets the size from the model. With no file
            // passed, the stored file only resizes the panel when width and height are both still
            // about 1, so a size the user has set is kept.
            bool sizeUpdate = true;
            if (string.IsNullOrEmpty(fileName))
            {
                fileName = props.ObjectFile;
                sizeUpdate = props.Width.NearEqual(1) && props.Height.NearEqual(1);
            }
            else
                props.ObjectFile = fileName;

            if (!string.IsNullOrEmpty(fileName) && File.Exists(fileName))
            {
                var sn = SceneManager.LoadSceneNode(fileName);
                if (sn != null)
                {
                    var extends = sn.GetWorldExtends();
                    // The model's x and y span the panel's top plane and z its depth. The values
                    // are rounded to four decimals, so 1.76543 becomes 1.7654. A flat extent in x
                    // or y leaves the size unchanged.
                    if (sizeUpdate && extends != null && !extends.x.NearZero() && !extends.y.NearZero())
                    {
                        // x, y is top plane
                        props.Width = Math.Round(extends.x, 4);
                        props.Height = Math.Round(extends.y, 4);
                        props.Depth = Math.Round(extends.z, 4);
                    }

                    // If the model carries roof-panel data, its panel type, peak power and
                    // position type replace the current properties.
                    BaseRoofPanelContour refProps = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(sn);
                    if (refProps != null)
                    {
                        props.PanelType = refProps.PanelType;
                        props.PeakPower = refProps.PeakPower;
                        props.PositionType = refProps.PositionType;
                    }

                    props.UpdateObjectFileInfoFromSceneNode(sn);

                    // The scene node is loaded only to be measured, so it is disposed of here.
                    SceneManager.DisposeSceneNode(sn);
                }
            }

            BaseSolarPanel panel = new BaseSolarPanel(document, null, null, Vector3.zeroVector, properties, true);
            // The prototype does not validate against a roof crease. Each clone inserted in
            // TransferPoint turns this back on.
            panel.AutoValidateRoofCrease = false;

            cursoringObject = panel;
            UpdateToggleOffsets();

            // The cursor is built after cursoringObject is set, because RebuildCursor3D reads the
            // prototype from the tool.
            PanelMatrixCursor cursor = new PanelMatrixCursor(this);
            cursor.RebuildCursor3D();
            this.cursor = cursor;
            UpdateCursor(null);

            optionsControl = new PanelMatrixOptionsControl(this);
        }

        #endregion


        #region "Properties"

        public override BasePropertiesCollList Properties => properties;

        #endregion


        #region "Rendering"

        /// <summary>
        /// Draws the grid outline as 3D lines. With no crease, the cursor is shown with the default
        /// form cursor. Over a crease at an invalid position, the form cursor becomes Cursors.No
        /// and no outline is drawn.
        /// </summary>
        protected override void UpdateCursor(IViewMapGeo viewMap)
        {
            PanelMatrixCursor cursor = this.cursor as PanelMatrixCursor;
            if (cursor == null)
                return;

            if (InsertionRoofCrease == null || !ValidPosition)
            {
                cursor.Lines3DClear();
                cursor.TypeOfCursor = CursorStandard.CursorType.Shown;
                if (InsertionRoofCrease != null)
                    FormCursor = Cursors.No;
                else
                    FormCursor = Cursors.Default;
                return;
            }

            BaseSolarPanel panel = cursoringObject as BaseSolarPanel;
            if (panel == null)
                return;

            FormCursor = Cursors.Default;

            // A fresh state per update, so the cell boxes describe the grid at the current pointer
            // position. With clipping off, matrixState is neither rebuilt nor filled.
            if (clipAtCrease)
                matrixState = new PanelMatrixState(countX, countY);

            // Uses the same grid extent and cell centring as the 3D cursor. For example, 5 panels
            // of width 1 with gap 0.2 give a width of 5.8 and cell centres from -2.4 to 2.4.
            double matrixWidth = panel.Width * countX + distanceX * (countX - 1);
            double matrixHeight = panel.Height * countY + distanceY * (countY - 1);
            Poly3ExList polys = new Poly3ExList();
            Vector3 offset = new Vector3();

            double rotXY = panel.RefNormalRotationXY;
            double rotZ = panel.RefNormalRotationZ;
            for (int x = 0; x < countX; x++)
            {
                for (int y = 0; y < countY; y++)
                {
                    offset.x = panel.Width * (x + 0.5);
                    if (x >= 1)
                        offset.x += distanceX * x;
                    offset.x -= 0.5 * matrixWidth;

                    offset.y = panel.Height * (y + 0.5);
                    if (y >= 1)
                        offset.y += distanceY * y;
                    offset.y -= 0.5 * matrixHeight;

                    Poly3ExList panelPolys = panel.GetOpeningPolys();
                    panelPolys.Translate(offset);
                    polys.AddRange(panelPolys);

                    if (clipAtCrease && matrixState != null)
                    {
                        // Each cell's box is rotated by the same XY and Z angles as the outline
                        // below, so the recorded boxes line up with the drawn panels.
                        BBox3 bbox = panelPolys.GetBBox();

                        bbox.Rotate(Vector3.zeroVector, Vector3.unitX, rotXY);
                        bbox.Rotate(Vector3.zeroVector, Vector3.unitZ, rotZ);

                        matrixState.SetPanel(x, y, bbox);
                    }
                }
            }
            // The outline is built in the panel's flat local plane and rotated only once, after
            // all the cells are in place.
            polys.Rotate(Vector3.zeroVector, Vector3.unitX, rotXY);
            polys.Rotate(Vector3.zeroVector, Vector3.unitZ, rotZ);

            cursor.TypeOfCursor = CursorStandard.CursorType.Alpha;
            cursor.Lines3DClear();
            cursor.Lines3DAddPolys(polys);
        }

        protected override void UpdateCursor3D()
        {
            PanelMatrixCursor cursor = this.cursor as PanelMatrixCursor;
            if (cursor == null)
                return;
            cursor.RebuildCursor3D();
        }

        /// <summary>
        /// Offers the grid's four corners as alternative anchor points, in the order (-,-), (+,-),
        /// (+,+), (-,+) in x and z. No offsets are added when the grid has no extent in either
        /// direction.
        /// </summary>
        protected override void UpdateToggleOffsets()
        {
            ResetToggleOffsets();

            BaseSolarPanel panel = cursoringObject as BaseSolarPanel;
            if (panel == null)
                return;

            double matrixWidth = panel.Width * countX + distanceX * (countX - 1);
            double matrixHeight = panel.Height * countY + distanceY * (countY - 1);
            if (matrixWidth.NearZero() || matrixHeight.NearZero())
                return;

            // For a 5.8 by 3.4 grid, the first corner is (-2.9, 0, -1.7).
            toggleOffsets.Add(new Vector3(-0.5 * matrixWidth, 0, -0.5 * matrixHeight));
            toggleOffsets.Add(new Vector3(0.5 * matrixWidth, 0, -0.5 * matrixHeight));
            toggleOffsets.Add(new Vector3(0.5 * matrixWidth, 0, 0.5 * matrixHeight));
            toggleOffsets.Add(new Vector3(-0.5 * matrixWidth, 0, 0.5 * matrixHeight));
        }

        #endregion


        #region "Options"

        internal int CountX
        {
            get => countX;
            set => countX = value;
        }

        internal int CountY
        {
            get => countY;
            set => countY = value;
        }

        internal double DistanceX
        {
            get => distanceX;
            set => distanceX = value;
        }

        internal double DistanceY
        {
            get => distanceY;
            set => distanceY = value;
        }

        internal bool ClipAtCrease
        {
            get => clipAtCrease;
            set => clipAtCrease = value;
        }

        #endregion


        #region "Event handling"

        /// <summary>
        /// Order matters here: the views are notified of the change, then the 2D outline and 3D
        /// cursor are rebuilt from the new options, and finally the views are told the options
        /// changed.
        /// </summary>
        internal void UpdateAllViews()
        {
            UpdateAllViews(ViewUpdateReason.Modified);
            UpdateCursor(null);
            UpdateCursor3D();
            UpdateAllViews(ViewUpdateReason.Options);
        }

        /// <summary>
        /// An aborted run always reports Abort, whatever the base class returned.
        /// </summary>
        public override Result Finish(bool aborted)
        {
            Result result = base.Finish(aborted);
            return aborted ? Result.Abort : result;
        }

        /// <summary>
        /// Places the whole grid at the clicked point. If there is no crease or the position is
        /// invalid, no panels are placed and the tool waits for the next point.
        /// </summary>
        protected override Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);

            if (InsertionRoofCrease == null || !ValidPosition)
                return Result.Next;

            BaseSolarPanel panel = cursoringObject as BaseSolarPanel;
            if (panel == null)
                return Result.InternalError;

            // View updates are suspended during the bulk insert, and the roof element is taken out
            // of the view managers. The finally block restores both, even after an error.
            bool enableViewMan = document.DisableAllViewMans(ViewManEnableToggleFlags.RedrawViews);
            try
            {
                document.ViewManRemove(InsertionRoofCrease.ParentRoofElement);

                double matrixWidth = panel.Width * countX + distanceX * (countX - 1);
                double matrixHeight = panel.Height * countY + distanceY * (countY - 1);
                Matrix4 normalTransform = panel.RefNormalRotationMatrix;
                BaseObjectCollList objects = new BaseObjectCollList(countX * countY);

                // The crease surfaces are checked against the cell boxes recorded by the last
                // UpdateCursor. Cells turned off here are skipped in the loop below.
                if (clipAtCrease && matrixState != null)
                    matrixState.SubstractPanel(point, InsertionRoofCrease.GetSurfaces());

                Vector3 localOffset = new Vector3();
                for (int x = 0; x < countX; x++)
                {
                    for (int y = 0; y < countY; y++)
                    {
                        try
                        {
                            if (clipAtCrease && matrixState != null)
                            {
                                if (!matrixState[x, y])
                                    continue;
                            }

                            localOffset.x = panel.Width * (x + 0.5);
                            if (x >= 1)
                                localOffset.x += distanceX * x;
                            localOffset.x -= 0.5 * matrixWidth;

                            // The grid is laid out in the x/z plane and turned by the panel's
                            // normal rotation matrix, whereas the cursor uses x/y plus separate
                            // rotations.
                            localOffset.y = 0;

                            localOffset.z = panel.Height * (y + 0.5);
                            if (y >= 1)
                                localOffset.z += distanceY * y;
                            localOffset.z -= 0.5 * matrixHeight;

                            localOffset.Transform(normalTransform);

                            BaseSolarPanel clone = cursoringObject.Clone() as BaseSolarPanel;
                            if (clone == null)
                                return Result.InternalError;

                            // Each clone is detached from the prototype's insertion parent and
                            // validates against the crease. It gets a fresh transform: its Z
                            // rotation, then a move to the cell position plus the chosen corner
                            // offset.
                            clone.SetInsertionParent(null);
                            clone.AutoValidateRoofCrease = true;
                            clone.Transformation.Reset();
                            clone.Transformation.RotateZ(clone.RefNormalRotationZ);
                            clone.Transformation.Move(currentPoint + localOffset + ToggleOffset);

                            InsertionRoofCrease.ParentRoofElement.AddChildElement(clone, false);

                            objects.Add(clone);
                        }
                        catch (Exception ex)
                        {
                            // A failing cell is logged and skipped, so the other panels are still
                            // inserted.
                            CyUtil.Logging.Log(this, ex);
                        }
                    }
                }

                // All the clones go into the document under a single undo entry. The entry is
                // closed even if the insert throws.
                document.DocUndoManager.OpenEntry(UndoManager.UndoType.None, undoText);
                try
                {
                    document.Insert(objects, InsertionRoofCrease.ParentRoofElement.Foil, Document.UndoMode.AddToParent);
                }
                finally
                {
                    document.DocUndoManager.CloseEntry();
                }
            }
            catch (CyUtil.BaseUserException ex)
            {
                // User-facing errors are shown in a message box titled with the undo text. Any
                // other exception is only logged.
                MessageBox.Show(ex.LocalizedUserMessage, undoText, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            catch (Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
            finally
            {
                document.ViewManInsert(InsertionRoofCrease.ParentRoofElement);
                if (enableViewMan)
                    document.EnableAllViewMans();
            }
            return Result.Next;
        }

        /// <summary>
        /// Saves the five options to the user configuration, creating the category if needed. The
        /// key names must match the ones the constructor reads.
        /// </summary>
        public override void OnDeactivate(Result result)
        {
            base.OnDeactivate(result);

            // Save options.
            var configCat = GlobalConfig.UserConfig.Categories[categoryName, true];
            if (configCat == null)
                return;

            configCat.SetValue("countX", countX);
            configCat.SetValue("countY", countY);

            configCat.SetValue("distanceX", distanceX);
            configCat.SetValue("distanceY", distanceY);

            configCat.SetValue("clipAtCrease", clipAtCrease);

            configCat.Configuration.PersistChanges();
        }

        #endregion


        #region "Private data"

        /// <summary>
        /// The configuration category is derived from this tool type and shared by the constructor
        /// and OnDeactivate.
        /// </summary>
        private static readonly string categoryName = GlobalConfig.GetCategoryName(CyConfigCategoryType.UserClient, typeof(PanelMatrixTool));

        #endregion

        private BasePropertiesCollList properties;
        /// <summary>
        /// Per-cell keep flags for clipping at the crease. Filled by UpdateCursor and trimmed by
        /// SubstractPanel in TransferPoint.
        /// </summary>
        private PanelMatrixState matrixState;
    }
}
