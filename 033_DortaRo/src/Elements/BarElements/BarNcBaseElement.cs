/*
 * Abstract base for bar-shaped CNC elements whose geometry lives in an NC node tree, the Bough,
 * which is held in the element's BarNcBaseProperties. The constructor attaches AEC properties and
 * syncs visualization materials. ConstructSolidGeometry rebuilds the solids either from external
 * result objects or by evaluating the Bough's NcTree, and it runs again after applied data,
 * reference or solid reconstruction, resizing and axis moves. Box parameters (a placement matrix
 * plus a size vector) come from an NcPage built over the Bough, or else from the Bough matrix and
 * its "L" parameter. They feed the axis line, the resize handles, the mutation origin, the toggle
 * offsets and the wireframe cylinder. Manual flags on the properties record pastes, axis moves and
 * changed operation counts, and the SchraubTool flag also switches the 2D line style.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;
using Brivelin.AECPlus;
using Brivelin.AECPlus.Elements.Common;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Materials;
using Brivelin.CyCore;
using Brivelin.CyCore.V2D;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;
using Brivelin.BridaRen;
using Brivelin.BridaRen.CAM;
using Brivelin.BridaRen.Solids;
using Brivelin.CySolid;
using Brivelin.CySolid.Collections;
using Brivelin.PrilaZo;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using DortaRo.Common.Tools;
using Math = System.Math;

namespace DortaRo.Elements.BarElements
{
    [Serializable]
    public abstract class BarNcBaseElement : NcElement, IAECTreeElement, ISerializable, IToggleOffsetProvider, INcElement, IResizableObject
    {
        public TorvolioTool3dUniversal universalTool3D;
        /// <summary>
        /// Bit flags tested in ConstructSolidGeometry against LocalNcViewBehavior.NoEntities and
        /// WireFrame; the constructor sets it to 0, which skips the wireframe and keeps the tree
        /// solids.
        /// </summary>
        public int viewTypeFlags;
        /// <summary>
        /// When non-null, ConstructSolidGeometry copies the solids out of this collection and
        /// returns before any tree evaluation, fabrication parameters or wireframe.
        /// </summary>
        protected Brivelin.BridaRen.Solids.SolidObjCollection mExternResultObjs;

        /// <summary>
        /// Explicit override read by IsManualPossible; while false, that property falls back to the
        /// SchraubTool manual flag.
        /// </summary>
        internal bool isManualPossible;

        /// <summary>
        /// The properties are added to objectProps before their materials are touched; a null
        /// properties argument leaves the element without AEC properties and skips all material
        /// handling.
        /// </summary>
        public BarNcBaseElement(Document doc, AECProperties properties, bool cloneVisuMat)
            : base(doc)
        {
            isManualPossible = false;
            viewTypeFlags = 0;
            if (properties != null)
            {
                objectProps.Add(properties);
                if (cloneVisuMat)
                {
                    properties.Materials.CloneOrInstantiateVisuMaterials();
                }
                // When the element's material list exists but is empty, every material's
                // visualization index is reset before UpdateVisuMaterials runs against that list.
                if (visualizationMaterials != null)
                {
                    if (visualizationMaterials.Count < 1)
                    {
                        foreach (AECMaterial current in properties.Materials)
                        {
                            current.ResetVisuMaterialIndex();
                        }
                    }
                }
                // Runs whenever properties were given, including when visualizationMaterials is
                // null.
                properties.Materials.UpdateVisuMaterials(visualizationMaterials);
            }
        }

        /// <summary>
        /// Copy constructor delegates entirely to the base; viewTypeFlags and isManualPossible keep
        /// their defaults of 0 and false here.
        /// </summary>
        public BarNcBaseElement(BarNcBaseElement src)
            : base(src)
        {
        }

        /// <summary>
        /// Deserialization constructor; no fields of this class are read back here, so
        /// viewTypeFlags and isManualPossible start at their defaults.
        /// </summary>
        public BarNcBaseElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        public abstract override object Clone();
        public abstract override object CloneUndo();

        /// <summary>
        /// ObjectVersion is set to 3 before the base writes its data, so the stored stream carries
        /// that version.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.ObjectVersion = 3;
            base.GetObjectData(info, context);
        }

        /// <summary>
        /// The root node is stored in NcBaseProperties, so replacing the properties also replaces
        /// the tree; the getter can create fresh properties (see NcBaseProperties).
        /// </summary>
        public override NcNode Bough
        {
            get { return NcBaseProperties.Bough; }
            set { NcBaseProperties.Bough = value; }
        }

        #region IResizeable

        /// <summary>
        /// Every resize modification is accepted.
        /// </summary>
        public bool CanDoModification(ResizeModifications modification)
        {
            return true;
        }

        /// <summary>
        /// Transforms local (0,0,0) and (boxSize.x,0,0) into world space, e.g. a length of 2 gives
        /// a line from the matrix origin to the point 2 units along local x; returns null when no
        /// box parameters are available.
        /// </summary>
        public Line3 GetAxis3D()
        {
            Matrix34 matrix;
            Vector3 boxSize;
            if (!GetBoxParameter(out matrix, out boxSize))
            {
                return null;
            }
            return new Line3(matrix.MultPoint(0, 0, 0), matrix.MultPoint(boxSize.x, 0, 0));
        }

        /// <summary>
        /// Builds a three-point open polyline: axis start, axis end, and the point one unit along
        /// local y, which gives Resize the cross-section orientation.
        /// </summary>
        public Poly3 GetAxis3D_as_Poly3()
        {
            Matrix34 matrix;
            Vector3 boxSize;
            if (!GetBoxParameter(out matrix, out boxSize))
            {
                return null;
            }
            var p = new Poly3();
            p.Points.Add(matrix.MultPoint(0, 0, 0));
            int n0 = p.Points.Add(matrix.MultPoint(boxSize.x, 0, 0));
            int n1 = p.Points.Add(matrix.MultPoint(0, 1, 0));
            p.Closed = false;
            return p;
        }

        /// <summary>
        /// Resize handles are the three-point polyline, so resizeData.newGeo in Resize carries the
        /// same point layout.
        /// </summary>
        public IGeo3D ResizeData
        {
            get { return GetAxis3D_as_Poly3(); }
        }

        /// <summary>
        /// Resizing happens in the plane z = 0 through the world origin.
        /// </summary>
        public Plane ResizePlane
        {
            get { return new Plane(Vector3.unitZ, Vector3.zeroVector); }
        }

        /// <summary>
        /// Writes the length into the "L" parameter of the first solid of the Bough.
        /// </summary>
        private void SetLength(double length)
        {
            Bough.Solids[0].SetParaDouble("L", length);
        }

        /// <summary>
        /// Rebuilds the beam from the edited polyline: points 0 and 1 give the new axis and length,
        /// and point 2 gives the roll about that axis; anything other than a Poly3 is ignored, and
        /// exceptions are logged, not rethrown.
        /// </summary>
        public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
        {
            base.Resize(resizeData, createUndoEntry);
            try
            {
                var poly = resizeData.newGeo as Poly3;
                if (poly == null)
                {
                    return;
                }
                // The inverse frame puts point 0 at the origin with the axis along x, so the y and
                // z of p3 measure the roll, e.g. p3 at (0,0,1) gives Atan2(1,0) = π/2 and a
                // rotation of −π/2 about X.
                Matrix34 invertedOriginal = Matrix34.FromTwoPointsInvers(poly.Points[0], poly.Points[1]);
                Vector3 org1 = invertedOriginal.MultPoint(poly.Points[0]);
                Vector3 new2 = invertedOriginal.MultPoint(poly.Points[1]);
                Vector3 p3 = invertedOriginal.MultPoint(poly.Points[2]);
                Matrix34 newMatrix = Matrix34.RotationX(-Math.Atan2(p3.z, p3.y))
                                     * Matrix34.FromTwoPoints(poly.Points[0], poly.Points[1]);
                // Name, posture, width and height come from the current properties; only the
                // matrix and the length (the distance between points 0 and 1) are new.
                var props = NcBaseProperties as BarBaseProperties;
                var line = new Line3(poly.Points[0], poly.Points[1]);
                // The new beam node is created under a fresh tree and becomes the Bough, so the
                // solids are rebuilt from it.
                var tree = new NcTree();
                Bough = tree.Root.CreateBeamNode(true, props.Name, newMatrix, props.AxisPosture, line.Length,
                    props.Width, props.Height, 1);
                ConstructSolidGeometry();
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
            }
        }

        #endregion

        #region Construction

        public override void InitDelegates(TreeMutationReason reason)
        {
            base.InitDelegates(reason);
        }

        /// <summary>
        /// Returns null for RetrieveGeometry and the element itself for every other reason.
        /// </summary>
        public override object GetUpdateData(TreeMutationReason reason)
        {
            if (reason == TreeMutationReason.RetrieveGeometry)
            {
                return null;
            }
            return this;
        }

        /// <summary>
        /// Returns the first BarNcBaseProperties in the list, or null for a null list or when none
        /// is present.
        /// </summary>
        private BarNcBaseProperties FindNcBaseProperties(IList list)
        {
            if (list == null)
            {
                return null;
            }
            foreach (var obj in list)
            {
                if (obj is BarNcBaseProperties)
                {
                    return obj as BarNcBaseProperties;
                }
            }
            return null;
        }

        /// <summary>
        /// Removes the "GapPositionPart1" attribute from each direct client of the given node;
        /// deeper descendants are not visited and clients without the attribute are left alone.
        /// </summary>
        internal static void RemoveGapAttributes(NcNode bough)
        {
            foreach (NcBaseNode node in bough.Clients)
            {
                NcAttribute attr = node.Attributes.Find("GapPositionPart1");
                if (attr != null)
                {
                    node.Attributes.Remove(attr);
                }
            }
        }

        /// <summary>
        /// Nothing is compared while a 3D preview is set or when either side lacks
        /// BarNcBaseProperties.
        /// </summary>
        protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
        {
            base.OnApplyingData(cancelEventArgs);
            if (NcBaseProperties.Preview3D != null)
            {
                return;
            }
            var oldProps = FindNcBaseProperties(cancelEventArgs.DataObjects);
            var props = FindNcBaseProperties(objectProps);
            if (oldProps == null || props == null)
            {
                return;
            }
            // When the incoming data and the current properties differ in their number of client
            // operations, both are marked with the SchraubTool and ManuelTave manual flags.
            if (oldProps.Bough.Clients.Count != props.Bough.Clients.Count)
            {
                oldProps.SetManuelFlag(ComponentManuelFlags.SchraubTool);
                oldProps.SetManuelFlag(ComponentManuelFlags.ManuelTave);
                props.SetManuelFlag(ComponentManuelFlags.SchraubTool);
                props.SetManuelFlag(ComponentManuelFlags.ManuelTave);
            }
        }

        /// <summary>
        /// Materials are synced first; then the change reason decides how much is rebuilt.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
            AECProperties props = GetAECProperties;
            if (props != null)
            {
                props.Materials.UpdateVisuMaterials(visualizationMaterials);
            }
            // Missing event data is treated like a full change: solids and the visualization
            // object are rebuilt.
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                ConstructSolidGeometry();
                visualizationObject = CreateVisualizationObject();
                return;
            }
            switch (eventArgs.EventArgs.Reason)
            {
                // A visualization-only change copies materials into the existing scene nodes
                // without rebuilding geometry; aborted or unchanged data does nothing, and reasons
                // not listed also do nothing.
                case DialogChangeReason.VisualizationChanged:
                    UpdateVisualizationMaterials();
                    return;
                case DialogChangeReason.AppliedDataAbortByUser:
                case DialogChangeReason.AppliedDataNoChange:
                    return;
                case DialogChangeReason.Default:
                    ConstructSolidGeometry();
                    visualizationObject = CreateVisualizationObject();
                    return;
                default:
                    return;
            }
        }

        /// <summary>
        /// After base reconstruction the materials are re-synced and the Bough is inserted under a
        /// new tree root, so it has the parent tree ConstructSolidGeometry looks up; errors are
        /// logged.
        /// </summary>
        public override void OnReconstructReferences()
        {
            try
            {
                base.OnReconstructReferences();
                AECProperties props = GetAECProperties;
                if (props != null)
                {
                    props.Materials.UpdateVisuMaterials(visualizationMaterials);
                }
                if (Bough != null)
                {
                    var tree = new NcTree();
                    Bough = tree.Root.InsertBough(Bough);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Base reconstruction runs first, then the solids are rebuilt from the current Bough.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            ConstructSolidGeometry();
        }

        #endregion

        #region Editing

        /// <summary>
        /// True if the request contains any of TranslateX, TranslateY, TranslateXY,
        /// TranslationSnap, Resize, Move or Rotate; e.g. Rotate alone passes the fourth check, and
        /// a request with none of these returns false.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            if (FlagSet.AnyFlagsSet(modification, Modifications.TranslateX))
            {
                return true;
            }
            if (FlagSet.AnyFlagsSet(modification, Modifications.TranslateY))
            {
                return true;
            }
            if (FlagSet.AnyFlagsSet(modification,
                Modifications.TranslateXY
                | Modifications.TranslationSnap
                | Modifications.Resize))
            {
                return true;
            }
            if (FlagSet.AnyFlagsSet(modification,
                Modifications.Move
                | Modifications.TranslateXY
                | Modifications.Rotate))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Uses the box matrix origin, falls back to the Bough matrix origin, and returns a zero
        /// vector if either lookup throws.
        /// </summary>
        public override Vector3 GetMutationOrigin(Modifications modification)
        {
            try
            {
                Matrix34 matrix;
                Vector3 boxSize;
                if (GetBoxParameter(out matrix, out boxSize))
                {
                    return matrix.Origin;
                }
                return Bough.Matrix.Origin;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return new Vector3();
            }
        }

        /// <summary>
        /// With box parameters available the list is replaced by a single zero offset and true is
        /// returned; otherwise the list is left untouched and false is returned.
        /// </summary>
        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
        {
            Matrix34 matrix;
            Vector3 boxSize;
            if (GetBoxParameter(out matrix, out boxSize))
            {
                toggleOffsets.Clear();
                int index = toggleOffsets.Add(new Vector3());
                return true;
            }
            return false;
        }

        #endregion

        #region View3D

        /// <summary>
        /// Draws nothing while there are no solids; top and section views are handled here, and all
        /// other views go to the base; exceptions are logged.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            try
            {
                if (solids == null)
                {
                    return;
                }
                if (solids.Count < 1)
                {
                    return;
                }
                // Top view: every face polygon with at least one contour is inserted, with 0.25
                // royal-blue lines when the SchraubTool manual flag is set and default lines
                // otherwise.
                if (viewMan is ViewManTopView)
                {
                    bool manuel = NcBaseProperties.IsManuel(ComponentManuelFlags.SchraubTool);
                    LineProperties linProps = null;
                    if (manuel)
                    {
                        linProps = new LineProperties(0.25f, Color.RoyalBlue);
                    }
                    else
                    {
                        linProps = new LineProperties();
                    }
                    foreach (var solid in solids)
                    {
                        foreach (Poly3Ex poly in solid.FacesPolys())
                        {
                            if (poly.Contours.Count >= 1)
                            {
                                viewMan.InsertPoly3Ex(this, poly, linProps, new FillProperties(),
                                    V2DObjectBehaviorFlags.HighlightWenn
                                    | V2DObjectBehaviorFlags.ContainedInGeometricBoundingBox
                                    | V2DObjectBehaviorFlags.ContainedInIntersectsBoxSel);
                            }
                        }
                    }
                    return;
                }
                else if (viewMan is ViewManSection)
                {
                    // The section view tests the same SchraubTool bit, but directly on
                    // ManuelStatus.
                    bool manually = FlagSet.AnyFlagsSet(NcBaseProperties.ManuelStatus, (int)ComponentManuelFlags.SchraubTool);
                    // Event handlers can supply LineProperties through returnedData; if they do,
                    // those win over the manual-flag colouring.
                    var evnt = new AECEventArgs(viewMan, eAECEventArgsDescription.CallCreateSectionLines);
                    AECEvents.FireOnLineStyleChangeBaseObject(this, evnt);
                    if (evnt.returnedData is LineProperties)
                    {
                        var linePropsSect = evnt.returnedData as LineProperties;
                        InsertSolid2DRep(viewMan, linePropsSect, FillProperties.Default);
                        return;
                    }
                    LineProperties linPropsSect = null;
                    if (manually)
                    {
                        linPropsSect = new LineProperties(0.25f, Color.RoyalBlue);
                    }
                    else
                    {
                        linPropsSect = new LineProperties();
                    }
                    InsertSolid2DRep(viewMan, linPropsSect, FillProperties.Default);
                    return;
                }
                else
                {
                    base.Insert2DRep(viewMan);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        public override void Insert3DRep(ViewMan3D viewMan)
        {
            try
            {
                base.Insert3DRep(viewMan);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Removes the element from the views, rebuilds its solids and inserts it again, so the
        /// views receive the new geometry; errors are logged.
        /// </summary>
        public void CreateBarNcBaseElementViewObject()
        {
            try
            {
                Document.ViewManRemove(this, true);
                ConstructSolidGeometry();
                Document.ViewManInsert(this, true);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        public override object GetRebuildElement(object sender, TreeMutationReason reason)
        {
            return base.GetRebuildElement(sender, reason);
        }

        #endregion

        /// <summary>
        /// A pasted element is marked with the ManuelCopy manual flag after base paste handling.
        /// </summary>
        public override void OnPastedObject(CopyObjectsEventArgs eventArgs)
        {
            base.OnPastedObject(eventArgs);
            SetManuel(ComponentManuelFlags.ManuelCopy);
        }

        /// <summary>
        /// Always starts from a cleared state: the visualization object is disposed and the solids
        /// are emptied, so an early return leaves the element with no solids.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            try
            {
                if (visualizationObject != null)
                {
                    DisposeVisualizationObject(false);
                }
                ClearSolidGeometry();
                AECProperties props = GetAECProperties;
                if (props == null)
                {
                    return;
                }
                // The tree material is the visualization index of the first AEC material, or −1
                // when there are no materials.
                var material = -1;
                if (props.Materials.Count > 0)
                {
                    material = props.Materials[0].VisuMaterialIndex;
                }
                if (mExternResultObjs != null)
                {
                    foreach (SolidObj current in mExternResultObjs)
                    {
                        var resultingSolid = current.mCySolid;
                        solids.Add(resultingSolid);
                    }
                    return;
                }
                // A Bough without a parent NcTree is inserted into a new one, because the solids
                // are produced by evaluating a tree.
                var tree = Bough.GetParentTree() as NcTree;
                if (tree == null)
                {
                    tree = new NcTree();
                    Bough = tree.Root.InsertBough(Bough);
                }
                NcNode beam = Bough;
                beam.MaterialID = material;
                // The cross-section is written into FabricationWidth and FabricationHeight on
                // every rebuild; MoveAxis translation expressions refer to these names.
                NcPara para1 = beam.Parameter.Set(new NcPara("FabricationWidth", CrossSectionWidth));
                NcPara para2 = beam.Parameter.Set(new NcPara("FabricationHeight", CrossSectionHeight));
                var resultingObjs = tree.CreateSolids();
                // With NoEntities set, the tree solids are not added and the create event is not
                // fired, though the wireframe can still be added.
                if (!FlagSet.AnyFlagsSet(viewTypeFlags, (int)LocalNcViewBehavior.NoEntities)
                    && resultingObjs != null)
                {
                    foreach (SolidObj obj in resultingObjs)
                    {
                        Solid solid = obj.mCySolid;
                        // Each solid receives the inverse of its object matrix as its texture
                        // matrix.
                        solid.TextureMatrixInverted = Matrix34.Invert(obj.mMatrix);
                        solids.Add(solid);
                    }
                    AECEvents.FireOnCreateBoxElement(this, new AECEventArgs(resultingObjs));
                }
                // Wireframe: a thin cylinder along the box axis, e.g. a width of 0.1 and a height
                // of 0.2 give section 0.1, 0.1/3 ≈ 0.033, and a first Cylinder argument of
                // min(0.01, 0.033) = 0.01.
                if (FlagSet.AnyFlagsSet(viewTypeFlags, (int)LocalNcViewBehavior.WireFrame))
                {
                    Matrix34 matrix;
                    Vector3 boxSize;
                    GetBoxParameter(out matrix, out boxSize);
                    double section = Util.Min(CrossSectionWidth, CrossSectionHeight);
                    double minDiameterSize = Util.Min(0.01, section / 3);
                    var resSolid = new Solid();
                    // The length is boxSize.x + 0.02 and the shift is −0.01 in z, so the cylinder
                    // overhangs 0.01 at each end before it is rotated about y by −π/2 and placed
                    // with the box matrix.
                    resSolid.Cylinder(minDiameterSize, boxSize.x + 0.02);
                    resSolid.Translate(0, 0, -0.01);
                    resSolid.Rotate(0, -Math.PI / 2, 0);
                    resSolid.Transform(new Matrix4(matrix));
                    int index = solids.Add(resSolid);
                }
                NcElementUtils.L(this);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        #region NcFunctions

        /// <summary>
        /// Reads the first ComponentBaseProperties in Properties; true only if it exists and has
        /// any bit of the flag set, and any exception yields false.
        /// </summary>
        public bool IsManuel(ComponentManuelFlags flag)
        {
            try
            {
                ComponentBaseProperties props = null;
                foreach (var current in Properties)
                {
                    props = current as ComponentBaseProperties;
                    if (props != null)
                    {
                        break;
                    }
                }
                if (props != null)
                {
                    if (FlagSet.AnyFlagsSet(props.ManuelStatus, (int)flag))
                    {
                        return true;
                    }
                }

                return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Only the first solid of the Bough is inspected; unless it is a brick, an ellipse or a
        /// polygon-along-spline, false is returned.
        /// </summary>
        private bool GetPageBoxParameter(ref Matrix34 matrix, ref Vector3 boxSize)
        {
            try
            {
                NcNode node = Bough;
                NcBaseSolid solid = node.Solids[0] as SolidBrick;
                if (solid == null)
                {
                    solid = node.Solids[0] as SolidEllipse;
                }
                if (solid == null)
                {
                    solid = node.Solids[0] as SolidPolyAlongSpline;
                }
                if (solid == null)
                {
                    return false;
                }
                // A BEAM-type NcPage over the Bough supplies the matrix and the three box sizes.
                var tmpPage = new NcPage(Bough, eRefPageTyp.BEAM, true);
                {
                    matrix = tmpPage.matrix;
                    boxSize = new Vector3(tmpPage.sizeX, tmpPage.sizeY, tmpPage.sizeZ);
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// The page result is preferred; otherwise the Bough matrix is cloned and the size is ("L",
        /// width, height); exceptions are logged and give false.
        /// </summary>
        public bool GetBoxParameter(out Matrix34 matrix, out Vector3 boxSize)
        {
            matrix = null;
            boxSize = null;
            try
            {
                if (GetPageBoxParameter(ref matrix, ref boxSize))
                {
                    return true;
                }
                matrix = Bough.Matrix.Clone() as Matrix34;
                boxSize = new Vector3(Bough.GetParaDouble("L"), CrossSectionWidth, CrossSectionHeight);
                // True only if the cloned matrix is a Matrix34.
                return matrix != null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// Gibt die Computierte Matrix zurück. Außerdem muss angegeben werden, ob der
        /// Anfangs- oder der Endpunkt am nächsten am übergebenen Punkt liegt.
        /// </summary>
        public bool GetBoxParameter(out Matrix34 matrix, out Vector3 boxSize, Vector3 refPoint, ref bool onBegin)
        {
            if (!GetBoxParameter(out matrix, out boxSize))
            {
                return false;
            }
            // A null refPoint returns false even though matrix and boxSize are already filled.
            if (refPoint == null)
            {
                return false;
            }
            // Compares the distances to the axis start and to the point boxSize.x along local x,
            // e.g. length 3 with refPoint 1 unit along the axis gives 1 < 2 and onBegin true;
            // equal distances give false.
            double startDist = refPoint.GetDistanceTo(matrix.Origin);
            double endDist = refPoint.GetDistanceTo(matrix.MultPointX(boxSize.x));
            onBegin = startDist < endDist;
            return true;
        }

        public Vector3 GetBBoxSize()
        {
            try
            {
                // Only nodes whose Typ lies in 10000..11000 inclusive are measured; the size is
                // max − min of the local box, and any other type, failure or exception gives null.
                NcNode node = Bough;
                if (node.Typ >= 10000 && node.Typ <= 11000)
                {
                    Vector3 min = null;
                    Vector3 max = null;
                    Matrix34 matr = null;
                    if (node.BeamGetLocalBox(node.SolidObject == null, ref min, ref max, ref matr))
                    {
                        return max - min;
                    }
                }
                return null;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Gibt dei Liste der Operationen (Tools) zurück
        /// </summary>
        /// <returns>Liste</returns>
        public List<NcNode> GetCncOperationList()
        {
            try
            {
                // Collects the direct clients of the Bough whose Typ lies in 0..9999 inclusive; an
                // exception returns null, not an empty list.
                var results = new List<NcNode>();
                foreach (NcNode child in Bough.Clients)
                {
                    if (child.Typ >= 0)
                    {
                        if (child.Typ <= 9999)
                        {
                            results.Add(child);
                        }
                    }
                }
                return results;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Versetzt die Achse der Rest-Körper bzw. Steckers an den im übergebenen
        /// Parameter angegebenen Referenzpunkt. Es wird nur der erste Körper
        /// (Index = 0) bearbeitet. Ausnahme8 es handelt sich um zylindrische
        /// Tools (Elliptische Schraubbohrung).
        /// </summary>
        public static bool MoveAxis(NcNode node, int refPoint)
        {
            try
            {
                // The check order here is brick, polygon-along-spline, ellipse, unlike
                // GetPageBoxParameter; only the first solid is changed.
                NcBaseSolid solid = node.Solids[0] as SolidBrick;
                if (solid == null)
                {
                    solid = node.Solids[0] as SolidPolyAlongSpline;
                }
                if (solid == null)
                {
                    solid = node.Solids[0] as SolidEllipse;
                }
                if (solid != null)
                {
                    // Existing movements are cleared, then at most one "Tx" translation is added;
                    // a refPoint outside 0..8 leaves the solid with no movement.
                    solid.Movements.Clear();
                    switch (refPoint)
                    {
                        case 5:
                            int t = solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)", "-(FabricationWidth/2)");
                            break;
                        case 1:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)-FabricationAxisDelta", "-(FabricationWidth/2)");
                            break;
                        case 2:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)+FabricationAxisDelta", "-(FabricationWidth/2)");
                            break;
                        case 7:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)", "-(FabricationWidth/2)+FabricationAxisUp");
                            break;
                        case 4:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)-FabricationAxisDelta", "-(FabricationWidth/2)+FabricationAxisUp");
                            break;
                        case 3:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)+FabricationAxisDelta", "-(FabricationWidth/2)+FabricationAxisUp");
                            break;
                        case 8:
                            solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)-FabricationAxisDelta", "-(FabricationHeight/2)");
                            break;
                        case 6:
                            int t2 = solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)+FabricationAxisDelta", "-(FabricationHeight/2)");
                            break;
                        case 0:
                            int t1 = solid.Movements.AddTranslation("Tx", "-(FabricationHeight/2)", "-(FabricationHeight/2)");
                            break;
                    }
                    // True is returned whenever a supported solid was found, regardless of what
                    // ComputeMovementsAndParameter reports; exceptions are logged and give false.
                    bool succ = node.ComputeMovementsAndParameter();
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// Versetzt die Achse der Rest-Körper bzw. Steckers an den im übergebenen
        /// Parameter angegebenen Referenzpunkt. Es wird nur der erste Körper
        /// (Index = 0) bearbeitet. Ausnahme8 es handelt sich um zylindrische
        /// Tools (Elliptische Schraubbohrung).
        /// </summary>
        public bool MoveAxis(int refPoint)
        {
            // Only after a successful move are the solids rebuilt and the SchraubTool manual flag
            // set.
            if (MoveAxis(Bough, refPoint))
            {
                ConstructSolidGeometry();
                SetManuel(ComponentManuelFlags.SchraubTool);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Die übergebenen Punkt entsprechen der Achse des Balken.
        /// </summary>
        public Matrix34 GetMatrixFromAxis(Vector3 axP1, Vector3 axP2)
        {
            // Builds the beam frame directly from the two axis points.
            return Matrix34.FromTwoPoints(axP1, axP2);
        }

        /// <summary>
        /// True when explicitly set to true; otherwise it mirrors the SchraubTool manual flag.
        /// </summary>
        public virtual bool IsManualPossible
        {
            get
            {
                if (!isManualPossible)
                {
                    if (IsManuel(ComponentManuelFlags.SchraubTool))
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return isManualPossible;
                }
            }
            set { isManualPossible = value; }
        }

        /// <summary>
        /// Tries the first entry of Properties, then scans the whole list; if none is found it logs
        /// a warning and appends a new BarBaseProperties, so this getter never returns null but may
        /// change Properties.
        /// </summary>
        public BarNcBaseProperties NcBaseProperties
        {
            get
            {
                BarNcBaseProperties p = Properties.Count > 0 ? Properties[0] as BarNcBaseProperties : null;
                if (p != null)
                {
                    return p;
                }
                foreach (var current in Properties)
                {
                    p = current as BarNcBaseProperties;
                    if (p != null)
                    {
                        return p;
                    }
                }
                Logging.Log(this, "Properties lost. So will be recreate!", LoggingType.Warning);
                p = new BarBaseProperties(GetType(), 0, true);
                int count = Properties.Add(p);
                return p;
            }
        }

        /// <summary>
        /// Width and height are multiplied by 100 and shown with one decimal under the current
        /// culture, e.g. 0.12 becomes "12.0".
        /// </summary>
        public override string ItemDescription
        {
            get
            {
                return NcBaseProperties.Name + ": Breite = " + string.Format("{0:f1}", NcBaseProperties.Width * 100) +
                       " [cm], Höhe = " + string.Format("{0:f1}", NcBaseProperties.Height * 100);
            }
        }

        /// <summary>
        /// The cross-section supplied by derived classes feeds the fabrication parameters, the
        /// fallback box size and the wireframe diameter.
        /// </summary>
        public abstract double CrossSectionHeight { get; }

        public abstract double CrossSectionWidth { get; }

        #endregion

        /// <summary>
        /// Does nothing until a visualization object exists.
        /// </summary>
        private void UpdateVisualizationMaterials()
        {
            if (visualizationObject == null)
            {
                return;
            }
            UpdateSceneNodeMaterials(visualizationObject);
        }

        /// <summary>
        /// Walks the scene tree recursively: nodes whose material index lies inside
        /// visualizationMaterials copy that material and the properties' texture transform,
        /// out-of-range or negative indices are skipped, and children are visited either way.
        /// </summary>
        private void UpdateSceneNodeMaterials(ISceneNode sceneNode)
        {
            try
            {
                if (sceneNode == null)
                {
                    return;
                }
                if (sceneNode.SolidMaterialIndex >= 0)
                {
                    if (sceneNode.SolidMaterialIndex < visualizationMaterials.Count)
                    {
                        sceneNode.Material.CopyFrom(visualizationMaterials[sceneNode.SolidMaterialIndex], false);
                        sceneNode.TextureTransform.CopyValuesFrom(NcBaseProperties.TextureTransform);
                    }
                }
                // Each recursive call catches its own exceptions, so a failing child is logged and
                // its siblings are still updated.
                for (int i = 0; i < sceneNode.ChildCount; i++)
                {
                    UpdateSceneNodeMaterials(sceneNode.GetChild(i));
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }
    }
}
