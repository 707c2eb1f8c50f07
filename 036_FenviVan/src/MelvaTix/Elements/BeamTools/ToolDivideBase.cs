/*
 * Lays out a run of parallel beams across an area and inserts them as a beam area. The area comes
 * either from clicks (a plane, a reference edge, then two or three points) or from an existing
 * area loaded through CreateRunningData. TransferPoint raises clickStep on each click, and
 * ModifyCursorOnReplace uses the same step to preview beams while the mouse moves. Both call
 * PlaceRunningBeams, which maps the points into the reference edge's local frame, fills the
 * divider's start, end and area length, and rebuilds AxisList. InsertBeams then opens the area
 * dialog and on OK either inserts the area directly or rebuilds the surrounding roof crease or
 * roof shape with the new rafters and trimmers.
 */
using System;
using System.Data;
using System.Collections;
using System.Windows.Forms;

using Torvolio.CyVisu;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;

using Torvolio.CyRoof;

using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;

using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Tools;

namespace FenviVan.MelvaTix.Elements.BeamTools
{
    /// <summary>
    /// Step-driven beam-area tool; the state shared between clicks, previews and insertion lives in
    /// the fields below and in the inherited refEdge, P1, P2, P3 and clickStep.
    /// </summary>
    public class ToolDivideBase : ToolBeamBase
    {
        /// <summary>
        /// Receives the fix-start, fix-end, height and width chosen in the area dialog; InsertBeams
        /// writes to it without a null check, so it has to be assigned before a dialog can be
        /// confirmed.
        /// </summary>
        protected BeamDivideProperties mRegisteredDivideProps = null;
        /// <summary>
        /// Working copy of the divide settings: PlaceRunningBeams writes positions and area length
        /// into its Divider, InsertBeams overwrites beam sizes and the first material from the
        /// roof, and each new BaseBeamArea gets a further clone of it.
        /// </summary>
        protected BeamDivideProperties mClonedDivideProps = null;

        /// <summary>
        /// Surfaces of the sibling roof surfaces under the same crease, expressed in the reference
        /// edge's frame; a new list on every PlaceRunningBeams call, so it stays empty outside a
        /// roof crease. TransferPoint reads its count at the fourth click.
        /// </summary>
        protected Poly3List mCyRoofSurfaceList = null;
        /// <summary>
        /// Surface the tool works on; PlaceRunningBeams gathers roof surfaces only when both this
        /// and mAecParent are set, and InsertBeams reaches the crease through its Tag.
        /// </summary>
        protected CyRoofSurface mTheRoofSurface = null;

        /// <summary>
        /// Reference edge frame inside the reference plane, set by PlaceRunningBeams; InsertBeams
        /// multiplies it by referencePlaneMatrix for the world placement, and ShowCursorInAllViews
        /// reuses it. ResetTool leaves it unchanged.
        /// </summary>
        protected Matrix34 mLocalMat = null;

        public ToolDivideBase(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor,
            Torvolio.CyCore.Tools.Tool.ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode)
        {
        }

        /// <summary>
        /// Returns the tool to its first click, so the next click picks a plane again.
        /// TransferPoint calls it after each insertion attempt, whether or not insertion succeeded.
        /// </summary>
        protected void ResetTool()
        {
            this.MultiCursor3D.cursorFlags = 0;

            AxisList.Clear();
            clickStep = 0;

            Referenceplane = null;
            mCyRoofSurfaceList = null;

            mAecParent = null;
            mTheRoofSurface = null;
        }

        /// <summary>
        /// Rebuilds the preview axes for a given divider with the frame and surfaces of the last
        /// PlaceRunningBeams call, then redraws; before a successful call mLocalMat is still null.
        /// </summary>
        public void ShowCursorInAllViews(
            ParamFieldDivider divider
            )
        {
            AxisList.Clear();
            AxisList = divider.GetBeamAxisList(mLocalMat, mCyRoofSurfaceList);

            base.ShowCursorInAllViews();

        }

        public override Torvolio.CyCore.Tools.Tool.Result OnKeyDown(object sender, KeyEventArgs e,
            IViewMapGeo viewMap)
        {
            Torvolio.CyCore.Tools.Tool.Result result = base.OnKeyDown(sender, e, viewMap);

            return result;
        }

        /// <summary>
        /// The prompt follows clickStep after a click has been handled: 0 asks for a plane, 1 for
        /// an edge, 2 to 4 for the first to third area point. Any other value keeps the base text.
        /// </summary>
        public override void SetStatusbarText()
        {
            base.SetStatusbarText();

            if (clickStep == 0)
            {
                Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strEnterPlane");
                return;
            }

            if (clickStep == 1)
            {
                Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBeamEnterEdge");
                return;
            }

            if (clickStep == 2)
            {
                Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBeamAreaPoint1");
                return;
            }

            if (clickStep == 3)
            {
                Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBeamAreaPoint2");
                return;
            }

            if (clickStep == 4)
            {
                Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBeamAreaPoint3");
                return;
            }
        }

        /// <summary>
        /// Live preview, only once a reference edge exists. Steps 1 and 2 update the plumb line,
        /// step 3 previews from P1 to the cursor with the default height, and step 4 uses the
        /// cursor as the height point. The step-3 preview also fills mCyRoofSurfaceList, which
        /// TransferPoint checks on the next click.
        /// </summary>
        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);

            if (refEdge == null)
            {
                return;
            }

            switch (clickStep)
            {
                case 1:
                    SetPlumbDirection();
                    SetPlumbPoints();
                    break;
                case 2:
                    SetPlumbDirection();
                    SetPlumbPoints();
                    break;
                case 3:
                    PlaceRunningBeams(P1, this.targetPoint, null);
                    break;
                case 4:
                    PlaceRunningBeams(P1, P2, this.targetPoint);
                    break;
            }
        }

        /// <summary>
        /// Records the axis length, then builds the beam frame from the axis ends; with a reference
        /// plane the axes lie in its local frame, so the result is carried into world space by
        /// referencePlaneMatrix.
        /// </summary>
        public override Matrix34 GetBeamMatrix(Line3 axis)
        {
            this.axisLenght = axis.Length;

            if (this.referencePlanePN == null)
            {
                return Matrix34.FromTwoPoints(axis.p1, axis.p2);
            }

            // Overwrite the originall method 
            return Matrix34.FromTwoPoints(axis.p1, axis.p2) * this.referencePlaneMatrix;
        }

        protected override bool SetReferencePlane(Vector3 point)
        {
            return base.SetReferencePlane(point);
        }

        /// <summary>
        /// Computes the layout from two run points and an optional height point. Each point is
        /// mapped into the reference plane, then into a frame along refEdge where x runs along the
        /// edge, starting at 0. Returns false when the height point lies on the edge line or when
        /// anything throws.
        /// </summary>
        protected bool PlaceRunningBeams(Vector3 p1, Vector3 p2, Vector3 p3)
        {
            try
            {
                // 1) Get local points for p1 and p2 in this.refEdge coordinate system
                // ( local: z = 0; x =[0, ..., this.refEdge.Length];);

                Line3 tmpLine = new Line3(this.ReferenceplaneMatrixInvers.MultPoint(refEdge.p1),
                    this.ReferenceplaneMatrixInvers.MultPoint(refEdge.p2));
                Matrix34 mRefEdgeMat = Matrix34.FromTwoPoints(tmpLine.p1, tmpLine.p2);
                Matrix34 mRefEdgeMatInvers = Matrix34.FromTwoPointsInvers(tmpLine.p1, tmpLine.p2);

                Vector3 localP1 = this.ReferenceplaneMatrixInvers.MultPoint(p1);
                Vector3 localP2 = this.ReferenceplaneMatrixInvers.MultPoint(p2);

                localP1 = mRefEdgeMatInvers.MultPoint(localP1);
                localP2 = mRefEdgeMatInvers.MultPoint(localP2);

                // Writes straight into the cloned properties' divider, so the preview and the
                // later dialog see the same values; the beam count is set to 0 first.
                ParamFieldDivider tmpProp = this.mClonedDivideProps.Divider;
                tmpProp.mCntBeams = 0.0;

                // Default area depth when no height point is given; its sign picks the side of the
                // edge, e.g. P2 at local y -5 turns it into -3.
                double tmpHeight = 3.0;

                if (p3 != null)
                {
                    Vector3 localP3 = this.ReferenceplaneMatrixInvers.MultPoint(p3);

                    localP3 = mRefEdgeMatInvers.MultPoint(localP3);

                    // A height point within 0.001 of the edge line gives no usable depth, so the
                    // placement fails.
                    if (Util.Abs(localP3.y) > 0.001)
                    {
                        // A height point on the negative side reverses refEdge and recomputes
                        // every local point in the reversed frame before the height is read; the
                        // reversed refEdge stays in place for later calls.
                        if (localP3.y < -0.00001)
                        {
                            refEdge = new Line3(refEdge.p2.Clone() as Vector3, refEdge.p1.Clone() as Vector3);
                            tmpLine = new Line3(this.ReferenceplaneMatrixInvers.MultPoint(refEdge.p1),
                                this.ReferenceplaneMatrixInvers.MultPoint(refEdge.p2));
                            mRefEdgeMat = Matrix34.FromTwoPoints(tmpLine.p1, tmpLine.p2);
                            mRefEdgeMatInvers = Matrix34.FromTwoPointsInvers(tmpLine.p1, tmpLine.p2);

                            localP1 = this.ReferenceplaneMatrixInvers.MultPoint(p1);
                            localP2 = this.ReferenceplaneMatrixInvers.MultPoint(p2);
                            localP3 = this.ReferenceplaneMatrixInvers.MultPoint(p3);

                            localP1 = mRefEdgeMatInvers.MultPoint(localP1);
                            localP2 = mRefEdgeMatInvers.MultPoint(localP2);
                            localP3 = mRefEdgeMatInvers.MultPoint(localP3);
                        }

                        tmpHeight = localP3.y;
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    // Without a height point, the fixed 3.0 is negated when P2 lies below -0.001
                    // on the local y axis.
                    if (localP2.y < -0.001)
                    {
                        tmpHeight *= (-1);
                    }
                }

                // Start and end take the two x values in ascending order, so the click order of P1
                // and P2 does not matter; e.g. x 4.0 and 1.5 give start 1.5, end 4.0.
                if (localP1.x < localP2.x)
                {
                    tmpProp.mStartPos = localP1.x;
                    tmpProp.mEndPos = localP2.x;
                }
                else
                {
                    tmpProp.mStartPos = localP2.x;
                    tmpProp.mEndPos = localP1.x;
                }

                // Stored so ShowCursorInAllViews and InsertBeams reuse the frame chosen here,
                // including any reversal above.
                this.mLocalMat = mRefEdgeMat;

                tmpProp.mAreaLen = tmpHeight;

                this.AxisList.Clear();

                this.mCyRoofSurfaceList = new Poly3List();

                BaseRoofCrease creaseParent = null;

                // Roof case: every child of the crease with the same runtime type as mAecParent
                // contributes its surface, converted into the edge frame, so the divider can fit
                // the beams against the roof.
                if (mAecParent != null && mTheRoofSurface != null)
                {
                    creaseParent = mAecParent.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;

                    if (creaseParent != null)
                    {
                        System.Type parentType = mAecParent.GetType();
                        // Combined world-to-edge transform: the reference plane inverse followed
                        // by the edge inverse.
                        Matrix34 mySurfaceMat = this.ReferenceplaneMatrixInvers * mRefEdgeMatInvers;

                        BaseObjectCollList roofSurfaces = creaseParent.FindChildren(parentType, false);

                        if (roofSurfaces != null)
                        {
                            IEnumerator enumerater = roofSurfaces.GetEnumerator();

                            while (enumerater.MoveNext())
                            {
                                BaseRoofSurface roofSurface = enumerater.Current as BaseRoofSurface;

                                CyRoofSurface tmpRoofSurface = roofSurface.GetRoofSurface(mySurfaceMat);

                                if (tmpRoofSurface != null)
                                {
                                    mCyRoofSurfaceList.Add(tmpRoofSurface);
                                }
                            }
                        }
                    }
                    // Axes computed against the gathered surfaces; when no crease was found, the
                    // call below replaces them with axes computed without surfaces.
                    this.AxisList = tmpProp.GetBeamAxisList(mRefEdgeMat, mCyRoofSurfaceList);
                }

                if (creaseParent == null)
                {
                    this.AxisList = tmpProp.GetBeamAxisList(mRefEdgeMat, null);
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
        /// Copies roof beam sizes and material into the settings, shows the area dialog and on OK
        /// builds the beams. Views stay disabled with accumulated updates until finally. Returns
        /// true only after the crease branch; a cancelled dialog, the branch without a crease and
        /// any exception reach false.
        /// </summary>
        protected bool InsertBeams()
        {
            bool bViewManDisabled = false;

            try
            {
                // Disable OpenGL view during creation to avoid display potential errors
                bViewManDisabled = base.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

                // World placement of the area: the edge frame from PlaceRunningBeams followed by
                // the reference plane matrix.
                Matrix34 localMat = this.mLocalMat * this.referencePlaneMatrix;

                BaseRoofSurface theRoofSurface = mAecParent as BaseRoofSurface;
                if (theRoofSurface != null)
                {
                    BaseRoofCrease roofCrease = theRoofSurface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                    if (roofCrease != null)
                    {
                        RoofCreaseProperties roofCreaseProps = roofCrease.BaseProps as RoofCreaseProperties;
                        BaseRoofShape roofShape = roofCreaseProps.Data.ParentRoof as BaseRoofShape;

                        if (roofShape != null)
                        {
                            // A double roof surface takes the double-roof height and width, any
                            // other surface the rafter section; left and right widths are set
                            // equal to the width.
                            if (this.mAecParent is BaseRoofDoubleSurface)
                            {
                                this.mClonedDivideProps.Divider.mBeamHeight = roofCreaseProps.Data.DoubleRoofHeight;
                                this.mClonedDivideProps.Divider.mBeamWidth = roofCreaseProps.Data.DoubleRoofWidth;
                                this.mClonedDivideProps.Divider.mBeamWidthLeft = roofCreaseProps.Data.DoubleRoofWidth;
                                this.mClonedDivideProps.Divider.mBeamWidthRight = roofCreaseProps.Data.DoubleRoofWidth;
                            }
                            else
                            {
                                this.mClonedDivideProps.Divider.mBeamHeight = roofCreaseProps.Data.Rafter.Height;
                                this.mClonedDivideProps.Divider.mBeamWidth = roofCreaseProps.Data.Rafter.Width;
                                this.mClonedDivideProps.Divider.mBeamWidthLeft = roofCreaseProps.Data.Rafter.Width;
                                this.mClonedDivideProps.Divider.mBeamWidthRight = roofCreaseProps.Data.Rafter.Width;
                            }

                            AECMaterial rafterMat = null;

                            // The roof material at index 7 is copied into the first material, or
                            // into a new one appended when the list is empty; in both cases its
                            // visual index is reset.
                            if (this.mClonedDivideProps.Materials.Count > 0)
                            {
                                rafterMat = this.mClonedDivideProps.Materials[0] as AECMaterial;

                                rafterMat.CopyValuesFrom((AECMaterial)roofShape.RoofProps.Materials[7]);
                                rafterMat.ResetVisuMaterialIndex();
                            }
                            else
                            {
                                rafterMat = new AECMaterial((AECMaterial)roofShape.RoofProps.Materials[7]);
                                rafterMat.ResetVisuMaterialIndex();

                                this.mClonedDivideProps.Materials.Add(rafterMat);
                            }
                        }
                    }
                }

                // The area gets its own clone, so edits made in the dialog do not change
                // mClonedDivideProps.
                BaseBeamArea tmpArea = new BaseBeamArea(base.Document,
                    this.mClonedDivideProps.Clone() as BeamDivideProperties,
                    localMat);

                tmpArea.multiTool3D = this;

                if (tmpArea.ShowDialog() == DialogResult.OK)
                {
                    // Only these four divider values are carried back into the registered
                    // settings.
                    this.mRegisteredDivideProps.Divider.mFixStart =
                        tmpArea.DivideProperties.Divider.mFixStart;
                    this.mRegisteredDivideProps.Divider.mFixEnd =
                        tmpArea.DivideProperties.Divider.mFixEnd;

                    this.mRegisteredDivideProps.Divider.mBeamHeight =
                        tmpArea.DivideProperties.Divider.mBeamHeight;

                    this.mRegisteredDivideProps.Divider.mBeamWidth =
                        tmpArea.DivideProperties.Divider.mBeamWidth;

                    BaseRoofCrease roofCreaseParent = null;
                    AECElement roofSurfaceParent = null;

                    // The crease is reached through the surface's Tag and decides between plain
                    // insertion and rebuilding the roof.
                    if (this.mTheRoofSurface != null)
                    {
                        roofSurfaceParent = this.mTheRoofSurface.Tag as BaseRoofSurface;
                    }

                    if (roofSurfaceParent != null)
                    {
                        roofCreaseParent = roofSurfaceParent.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                    }

                    // No crease: the area is attached to the surface when there is one, its beams
                    // are built and added as its children with manual editing allowed, and it is
                    // inserted with its own undo entry.
                    if (roofCreaseParent == null)
                    {
                        if (roofSurfaceParent != null)
                        {
                            roofSurfaceParent.AddChildElement(tmpArea, false);
                        }

                        tmpArea.ConstructSolidGeometry();

                        foreach (AECElement beam in tmpArea.GetBeams())
                        {
                            AECElement classRafter = beam as AECElement;

                            AECNcNodeElement rafter = classRafter as AECNcNodeElement;
                            if (rafter != null)
                            {
                                rafter.IsManualPossible = true;
                            }

                            tmpArea.AddChildElement(classRafter, false);
                        }

                        tmpArea.AddUndoEntry(Document.UndoMode.escape, Torvolio.CyCore.UndoRedo.UndoManager.UndoType.none);
                        tmpArea.InsertTreeToDocument(TreeArgs.defaultTreeArgs, this.foil, true);
                    }
                    else
                    {
                        // Crease branch: with the carpentry plugin the whole roof shape is
                        // rebuilt, otherwise only the crease. The undo entry captures that element
                        // before anything below changes it.
                        BaseRoofShape parentRoofShape = roofCreaseParent.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                        bool isCarpentry = RoofUtils.TestExistCarpentryPlugin(parentRoofShape);

                        TreeUndoEntry treeUndoEntry = new TreeUndoEntry(this.document,
                            Torvolio.CyCore.UndoRedo.UndoManager.UndoType.treeList, this.undoText);

                        if (isCarpentry)
                        {
                            treeUndoEntry.AddUndoElement(parentRoofShape);
                        }
                        else
                        {
                            treeUndoEntry.AddUndoElement(roofCreaseParent);
                        }

                        treeUndoEntry.CloseEntry();

                        // The area is attached before its geometry is built, and the crease or
                        // roof shape is taken out of the document before its children change; it
                        // is inserted again at the end.
                        roofSurfaceParent.AddChildElement(tmpArea, false);

                        tmpArea.ConstructSolidGeometry();
                        AECElementList beams = tmpArea.GetBeams();

                        if (isCarpentry == false)
                        {
                            roofCreaseParent.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                        }
                        else
                        {
                            parentRoofShape.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                        }

                        // Existing rafters that are not manual geometric ones go to TerminateBeams
                        // together with the new beams; the returned rays describe rafters to
                        // create, and the array passed in receives trimmer entries.
                        BaseObjectCollList oldRafters = ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel(roofCreaseParent, typeof(BeamRafter), true);

                        RoofStaticalStructure rss = new RoofStaticalStructure(roofCreaseParent.FindParent(typeof(BaseRoofShape)) as AECRoofElement);

                        BaseObjectCollList newRafters = new BaseObjectCollList();

                        foreach (AECElement nd in beams)
                        {
                            BaseObject tmpRafter = nd as BaseObject;
                            newRafters.Add(tmpRafter);
                        }

                        RayXYZArray rays = new RayXYZArray();

                        RayXYZArray myXYZArray = rss.TerminateBeams(roofCreaseParent, oldRafters, newRafters, rays);

                        // Each returned ray carries rafter info; a rafter is created from the
                        // parent beam's properties and its node, built, and placed under the area.
                        foreach (RayXYZ ray in myXYZArray.Rays)
                        {
                            ab.RafterBeamInfo line = ray.Tag as ab.RafterBeamInfo;

                            BaseNcBeamProperties nodeProps = new BaseNcBeamProperties(line.parentBeam.BeamProperties, line.ncNode);

                            BeamRafter neuRafter = roofCreaseParent.NewRafter(document, nodeProps);

                            neuRafter.Document = this.Document;
                            neuRafter.ConstructSolidGeometry();

                            tmpArea.AddChildElement(neuRafter, false);
                        }

                        // Trimmer joints are built the same way from each ray's trimmer info and
                        // also placed under the area.
                        if (rays.Count > 0)
                        {
                            foreach (RayXYZ ray in rays.Rays)
                            {
                                ab.TrimmerInfo line = ray.Tag as ab.TrimmerInfo;

                                BaseNcBeamProperties nodeProps = new BaseNcBeamProperties(
                                    BeamTrimmerJoint.GetBaseCreationNcBeamProperties(line.ParentAECElement, line.location),
                                    line.ncNode);

                                BeamTrimmerJoint trimmer = new BeamTrimmerJoint(this.document,
                                    nodeProps);

                                trimmer.Document = this.Document;

                                trimmer.ConstructSolidGeometry();

                                tmpArea.AddChildElement(trimmer, false);
                            }
                        }

                        // Reinserts whichever element was removed; for a roof shape the user is
                        // first asked whether to restrict timber details before the full rebuild.
                        if (isCarpentry == false)
                        {
                            roofCreaseParent.ConstructSolidGeometry();

                            roofCreaseParent.InsertTreeToDocument(TreeArgs.defaultTreeArgs, this.foil, true);

                        }
                        else
                        {
                            bool bDetailRestrict = RoofUtils.AskTimberDetailsRestrict(parentRoofShape);

                            parentRoofShape.ConstructSolidGeometryEx(true, bDetailRestrict, true);

                            parentRoofShape.InsertTreeToDocument(TreeArgs.defaultTreeArgs, this.foil, true);
                        }

                        return true;
                    }
                }

                return false;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);

                return false;
            }
            finally
            {
                // Enable OpenGL viewing again after creation is done.
                if (bViewManDisabled)
                {
                    base.Document.EnableAllViewMans(true);
                }
            }
        }

	    /// <summary>
	    /// Prepares the tool to re-edit an existing beam area. It walks up from the area to its
	    /// roof surface, crease and section and returns false if any is missing. Otherwise it sets
	    /// up the edge, reference plane, cursor and preview the way the click steps would.
	    /// </summary>
	    public bool CreateRunningData(BeamDivideProperties dividerProps)
	    {
		    // Locate the reference edge of rafters inside the roof plugin
		    BaseRoofSection roofSection = null;
		    BaseRoofSurface roofSurface = null;
		    BaseRoofCrease roofCrease = null;

		    BaseBeamArea tmpBeamArea = dividerProps.Parent as BaseBeamArea;
		    if (tmpBeamArea == null) return false;

		    roofSurface = tmpBeamArea.FindParent(typeof(BaseRoofSurface)) as BaseRoofSurface;
		    if (roofSurface == null) return false;

		    roofCrease = tmpBeamArea.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
		    if (roofCrease == null) return false;

		    roofSection = roofSurface.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
		    if (roofSection == null) return false;

            // The reference edge comes from the section's data instead of a click.
            refEdge = roofSection.SectionProperties.Data.ReferenceEdge.Clone() as Line3;

            this.mClonedDivideProps = dividerProps.Clone() as BeamDivideProperties;

            // Needed for later plane calculations
            CyRoofSurface roofSurfaceLine = roofSurface.RoofSurface;

            Plane planeTmp = roofSurfaceLine.GetPolygonPlane();

            // Point-normal plane rebuilt from the polygon plane, with the point at Normal times D.
            referencePlanePN = new PlanePN(planeTmp.Normal * planeTmp.D, planeTmp.Normal);

            // Setting both fields turns on the roof-surface gathering in PlaceRunningBeams.
            this.mTheRoofSurface = roofSurfaceLine;
            this.mAecParent = roofSurface;

            this.referencePlaneMatrix = roofCrease.CreaseMatrix;
		    this.referencePlaneMatrixInvers = roofCrease.MatrixToLocal;

            // The stored start and end positions become world points on the crease frame's x axis,
            // e.g. positions 0.5 and 4.0 give local (0.5, 0, 0) and (4.0, 0, 0).
            Vector3 startP = referencePlaneMatrix.MultPoint(new Vector3(dividerProps.Divider.mStartPos, 0.0, 0.0));
            Vector3 endP = referencePlaneMatrix.MultPoint(new Vector3(dividerProps.Divider.mEndPos, 0.0, 0.0));

            CreateCursor();
            MultiCursor3D.cursorFlags = CursorMulti3DFlags.beam | CursorMulti3DFlags.crosswire
				| CursorMulti3DFlags.beamWireframe;

            // P1 and the target stand for a first point already clicked and the cursor resting on
            // the second.
            P1.CopyValuesFrom(startP);
            this.TargetPoint = new Vector3(endP);

            this.PlaceRunningBeams(startP, endP, null);

            return true;
	    }

        /// <summary>
        /// Handles each click. clickStep is raised first, so after a click it counts the points
        /// taken. A click with no plane sets the plane, lets GetPlaneNextStep adjust the step and
        /// raises it again; if it reaches 2 this way, the same click also tries to pick the edge
        /// below.
        /// </summary>
        protected override Result TransferPoint(Vector3 point)
        {
            try
            {
                clickStep++;
                base.TransferPoint(point);

                if (this.Referenceplane == null)
                {
                    clickStep = 1;
                    this.SetReferencePlane(point);
                    this.Poly.Points.Clear();
                    this.MultiCursor3D.cursorFlags = 0;

                    this.MultiCursor3D.cursorFlags = CursorMulti3DFlags.edgeUnderCursor;

                    GetPlaneNextStep(ref clickStep);
                    
                    clickStep++;
                }

                if (clickStep == 2)
                {
                    // With no edge under the cursor the step goes back to 1, so the next click
                    // tries again.
                    Line3 tmpLine = GetSnapEdge();

                    if (tmpLine != null)
                    {
                        this.refEdge = tmpLine.Clone() as Line3;
                        this.SetPlumbDirection();

                        this.MultiCursor3D.cursorFlags = 0;

                        this.MultiCursor3D.cursorFlags = CursorMulti3DFlags.crosswire | CursorMulti3DFlags.edgeAndPlumbEdge;
                    }
                    else
                    {
                        clickStep = 1;
                    }
                    
                }
                else if (clickStep == 3)
                {
                     // First Point
                    P1 = new Vector3(targetPoint);
                
                    this.MultiCursor3D.cursorFlags = 0;
                    
                    this.MultiCursor3D.cursorFlags = CursorMulti3DFlags.beam | CursorMulti3DFlags.crosswire
					    | CursorMulti3DFlags.beamWireframe;
                }
                else if (clickStep == 4)
                {
                     // Second Point
                    P2 = new Vector3(targetPoint);

                    this.MultiCursor3D.cursorFlags = 0;

                    this.MultiCursor3D.cursorFlags = CursorMulti3DFlags.beam | CursorMulti3DFlags.crosswire
					    | CursorMulti3DFlags.beamWireframe;

                    // In a roof crease the last preview filled the surface list, so two points
                    // suffice and the tool inserts now; otherwise it waits for a height point at
                    // step 5.
                    if (this.mCyRoofSurfaceList != null && this.mCyRoofSurfaceList.Count > 0)
                    {
                        if (this.PlaceRunningBeams(P1, P2, null))
                        {
                            InsertBeams();
                        }

                        ResetTool();
                    }
                }
                else if (clickStep == 5)
                {
                    // 3. Point: Height
                    P3 = new Vector3(targetPoint);

                    // The height point sets depth and side; insertion is skipped when
                    // PlaceRunningBeams fails, but the tool resets either way.
                    if (this.PlaceRunningBeams(P1, P2, P3))
                    {
                        InsertBeams();
                    }

                    ResetTool();
                }

                return Result.success;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return Result.failure;
            }
        }

        public AECElement AecParent
        {
            get
            {
                return mAecParent;
            }
            set
            {
                mAecParent = value;
            }
        }
    }
}
