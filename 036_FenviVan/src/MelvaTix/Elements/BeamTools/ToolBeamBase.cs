/*
 * Places timber beams and roof rafters in 3D from picked points P1, P2 and P3, measured against a
 * reference plane and a reference edge. It turns the beam axis into a placement matrix and inserts
 * the element once the user confirms its dialog. The begin side, end side, height position and
 * canting angle are static, so every instance shares them and they carry over into later tool
 * runs; the keys Q, E, W, U and Z cycle them through ChangeCursorStyle. SetPlumbDirection needs
 * the reference edge and both plane matrices, and SetPlumbPoints uses the direction it stores to
 * keep the target off that edge. After each insertion the inserted element's properties are copied
 * back into mBeamProperties, so the next element starts with them.
 */
using System;
using System.Text;
using System.Diagnostics;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Tools;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.Elements.BeamTools
{
    /// <summary>
    /// The base is given the Lines polygon type. Placement state is split between static fields
    /// shared by all instances and per-instance fields such as mSuppHeight, clickStep and
    /// mBeamProperties.
    /// </summary>
    public class ToolBeamBase : ToolMulti3D
    {
        /// <summary>
        /// World-space direction perpendicular to the reference edge within the reference plane.
        /// SetPlumbDirection sets it, and step 2 of SetPlumbPoints uses it to push the target away
        /// from the edge. It is normalized only in plane coordinates before being mapped back.
        /// </summary>
        private Vector3 mPlumbDirection;

        #region Fields

        /// ePlacePosHeightTyp.bottom
        protected static ePlacePosHeightTyp mPlacePosHeight = ePlacePosHeightTyp.bottom;

        /// ePlacePosTyp.center
        protected static ePlacePosTyp mPlacePosBegin = ePlacePosTyp.center;

        /// ePlacePosTyp.center
        protected static ePlacePosTyp mPlacePosEnd = ePlacePosTyp.center;

        /// 0.0
        protected static double mRotationX = 0.0;

        /// null
        protected AECProperties mProperties;

        /// <summary>
        /// Template for new beams. It is not null once the constructor has run, it is copied for
        /// each insertion, and it is overwritten by the inserted element's properties afterward.
        /// </summary>
        private BaseNcBeamProperties mBeamProperties;

        /// <summary>
        /// Smallest distance the target may keep from its perpendicular foot on the reference edge
        /// in step 2. A target that comes closer is pushed out along the plumb direction.
        /// </summary>
        private double mMinPlumbDistance = 0.01;

        /// <summary>
        /// Extra Z offset in reference-plane coordinates. GetBeamMatrix applies it as the last
        /// translation before the plane matrix.
        /// </summary>
        protected double mSuppHeight;

        /// null
        protected AECElement mAecParent;

        /// <summary>
        /// Current picking step. Steps 2 and 3 adjust P1 and P3 against the reference edge, steps
        /// above 3 set P2, and SetPlumbDirection resets the step to 1 when it fails.
        /// </summary>
        protected int clickStep;

        #endregion Fields

        #region Constructors
        public ToolBeamBase(Document doc, BFoil foil, String undoText,
            Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, ToolPolygon.PolyType.Lines)
        {
            // Width and height come from the stored beam properties when a BaseNcBeamProperties
            // set exists. Otherwise a default free-timber set is built, so mBeamProperties always
            // holds a value afterward.
            this.mProperties = (AECProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseNcBeam), 0, typeof(BaseNcBeamProperties));
            this.mBeamProperties = this.mProperties as BaseNcBeamProperties;
            if (this.mBeamProperties == null)
            {
                this.mBeamProperties = new BaseNcBeamProperties(typeof(BaseNcBeam), eNcBeamTypes.FreeTimber, true);
            }
            this.CrossSectionWidth = this.mBeamProperties.Width;
            this.CrossSectionHeight = this.mBeamProperties.Height;
            base.CreateElementEdgeBuffer();
        }
        #endregion Constructors

        #region Methods

        protected override bool SetReferencePlane(Vector3 point)
        {
            bool result = base.SetReferencePlane(point);
            if (result)
            {
                // The parent is looked up only on success, so mAecParent keeps its earlier value
                // when the plane is rejected.
                this.mAecParent = base.FindParent();
            }
            return result;
        }

        /// <summary>
        /// defines normalvector for plumbline
        /// </summary>
        protected void SetPlumbDirection()
        {
            try
            {
                // Both endpoints go into plane coordinates so the perpendicular can be taken in
                // the plane's XY. Example: a local direction (3, 4, 0) gives (-4, 3, 0), which
                // normalizes to (-0.8, 0.6, 0), a 90-degree counterclockwise turn.
                Vector3 value = this.referencePlaneMatrixInvers.MultPoint(this.refEdge.p1);
                Vector3 vector = this.referencePlaneMatrixInvers.MultPoint(this.refEdge.p2) - value;
                Trace.WriteLine("LocalDir: " + vector.ToString());
                Vector3 n = Vector3.Normalize(new Vector3(-vector.y, vector.x, 0.0));
                // Mapped back as a normal, so the plane matrix's translation does not affect the
                // direction.
                this.mPlumbDirection = this.referencePlaneMatrix.MultNormalNotNormalize(n);
            }
            catch
            {
                // On any exception the reference edge is dropped and picking returns to step 1, so
                // the user has to choose the edge again.
                this.refEdge = null;
                this.clickStep = 1;
            }
        }

        /// <summary>
        /// Adjusts P1, P2, P3 and the target point according to clickStep. Nothing changes without
        /// a reference edge or for steps below 2. Returns false only when an exception was logged.
        /// </summary>
        protected virtual bool SetPlumbPoints()
        {
            try
            {
                if (this.refEdge != null)
                {
                    switch (this.clickStep)
                    {
                        case 2:
                            {
                                // Step 2: P1 becomes the foot of the perpendicular from the target
                                // onto the edge line, and P3 becomes the target. Example: a target
                                // 0.004 from its foot is moved to the foot plus 0.01 times the
                                // plumb direction, which keeps P1 and P3 apart.
                                Vector3 vector = ToolMulti3D.PerpendicularPoint(this.refEdge.p1, this.refEdge.p2, this.targetPoint);
                                if (vector != null)
                                {
                                    if (vector.GetDistanceTo(this.targetPoint) < this.mMinPlumbDistance)
                                    {
                                        this.targetPoint.CopyValuesFrom(vector + this.mPlumbDirection * this.mMinPlumbDistance);
                                    }
                                    this.P1 = new Vector3(vector);
                                    this.P3 = new Vector3(this.targetPoint);
                                }
                                else
                                {
                                    // Without a perpendicular foot, P1 falls back to the start of
                                    // the edge.
                                    this.P1 = new Vector3(this.refEdge.p1);
                                    this.P3 = new Vector3(this.targetPoint);
                                }
                                break;
                            }
                        case 3:
                            {
                                // Step 3: the target slides along the edge while keeping P3's
                                // perpendicular offset from it. Example: if P3 sits 0.5 above its
                                // foot and the new target projects to foot F, P1 becomes F and the
                                // target becomes F plus that 0.5 offset.
                                Vector3 vector2 = ToolMulti3D.PerpendicularPoint(this.refEdge.p1, this.refEdge.p2, this.targetPoint);
                                Vector3 vector3 = ToolMulti3D.PerpendicularPoint(this.refEdge.p1, this.refEdge.p2, this.P3);
                                if (vector2 != null && vector3 != null)
                                {
                                    Vector3 vector4 = this.P3 - vector3;
                                    this.P1 = vector2;
                                    this.targetPoint = vector2 + vector4;
                                }
                                else
                                {
                                    // If either projection fails, P3 is set back to the start of
                                    // the edge.
                                    this.P3 = new Vector3(this.refEdge.p1);
                                }
                                break;
                            }
                        default:
                            // Steps above 3 take the target as the axis end P2; steps 0 and 1
                            // leave everything unchanged.
                            if (this.clickStep > 3)
                            {
                                this.P2 = new Vector3(this.targetPoint);
                            }
                            break;
                    }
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
        /// Cycles the shared height position bottom, center, top, then back to bottom. Any other
        /// value also goes to bottom. Always returns true so the key counts as handled.
        /// </summary>
        protected bool MoveZ()
        {
            switch (ToolBeamBase.mPlacePosHeight)
            {
                case ePlacePosHeightTyp.bottom:
                    ToolBeamBase.mPlacePosHeight = ePlacePosHeightTyp.center;
                    break;
                case ePlacePosHeightTyp.center:
                    ToolBeamBase.mPlacePosHeight = ePlacePosHeightTyp.top;
                    break;
                default:
                    ToolBeamBase.mPlacePosHeight = ePlacePosHeightTyp.bottom;
                    break;
            }
            return true;
        }

        /// <summary>
        /// Moves to the next enum value and wraps from right to left. The exact cycle follows the
        /// declared order of ePlacePosTyp.
        /// </summary>
        protected bool ChangePlacePoint(ref ePlacePosTyp placePoint)
        {
            if (placePoint == ePlacePosTyp.right)
            {
                placePoint = ePlacePosTyp.left;
            }
            else
            {
                placePoint++;
            }
            return true;
        }

        /// <summary>
        /// Adds an angle given in degrees to the shared canting, which is kept in radians. With
        /// 90-degree steps the sum runs 0, π/2, π, 3π/2, and at 2π (about 6.2832) it exceeds the
        /// limit and returns to 0, giving four positions.
        /// </summary>
        protected bool Canting(double dAngleGRAD)
        {
            ToolBeamBase.mRotationX += dAngleGRAD * Math.PI / 180.0;
            if (ToolBeamBase.mRotationX > 6.280043714525997)
            {
                ToolBeamBase.mRotationX = 0.0;
            }
            return true;
        }

        /// <summary>
        /// Shows the dialog for a preview beam and, on OK, builds and inserts the final beam.
        /// Returns false for any other dialog result.
        /// </summary>
        protected bool InsertBeam(bool lenXEditable)
        {
            Line3 axis = new Line3(this.P1, this.P2);
            Matrix34 beamMatrix = this.GetBeamMatrix(axis);
            // Works on a copy, so the template changes only through the copy-back after insertion.
            BaseNcBeamProperties baseNcBeamProperties = new BaseNcBeamProperties(this.mBeamProperties);
            baseNcBeamProperties.lenXEditable = lenXEditable;
            baseNcBeamProperties.AxisPosture = eAxisPosture.EndHead3;
            BaseNcBeam baseNcBeam = new BaseNcBeam(base.Document, beamMatrix, base.AxisLength, baseNcBeamProperties);
            bool result;
            if (baseNcBeam != null)
            {
                baseNcBeam.multiTool3D = this;
                if (baseNcBeam.ShowDialog(Torvolio.CyCore.Application.MDIParent as IWin32Window) == DialogResult.OK)
                {
                    // P2 is read again from TargetPoint after the dialog, so the axis and matrix
                    // are recomputed from the point as it stands at that moment.
                    this.P2 = this.TargetPoint;
                    axis = new Line3(this.P1, this.P2);
                    beamMatrix = this.GetBeamMatrix(axis);
                    // The Bough attributes are cloned before the rebuild and copied onto the new
                    // beam, so they carry over to it.
                    NcAttributeCollection ncAttributeCollection = baseNcBeamProperties.Bough.Attributes.Clone();
                    baseNcBeam = new BaseNcBeam(base.Document, beamMatrix, base.AxisLength, baseNcBeamProperties);
                    baseNcBeam.Bough.Attributes.CopyValuesFrom(ncAttributeCollection);
                    baseNcBeam.ConstructSolidGeometry();
                    base.Document.Insert(baseNcBeam, base.foil, this.UndoTextRef);
                    // The inserted beam's properties become the template for the next beam.
                    this.mBeamProperties.CopyValuesFrom(baseNcBeam.BeamProperties);
                    result = true;
                    return result;
                }
            }
            result = false;
            return result;
        }

        /// <summary>
        /// Inserts a rafter the way InsertBeam inserts a beam. When the current roof surface sits
        /// under a roof crease, the crease is rebuilt around the new rafter. View updates are
        /// accumulated meanwhile, and any exception returns false.
        /// </summary>
        protected bool InsertRafter()
        {
            bool viewMansDisabled = false;

            bool result;
            try
            {
                // The flag records whether this call disabled the view managers; finally
                // re-enables them only in that case, including after an exception.
                viewMansDisabled = base.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                Line3 axis = new Line3(this.P1, this.P2);
                Matrix34 beamMatrix = this.GetBeamMatrix(axis);
                BaseNcBeamProperties baseNcBeamProperties = new BaseNcBeamProperties(this.mBeamProperties);
                baseNcBeamProperties.AxisPosture = eAxisPosture.EndHead3;
                BaseRoofCrease baseRoofCrease = null;
                // A null current surface makes the Tag access throw, which ends in the catch and
                // returns false. Without a crease above the surface, the rafter is stand-alone.
                BaseRoofSurface baseRoofSurface = ((Poly3W)this.CurrRoofSurface).Tag as BaseRoofSurface;
                if (baseRoofSurface != null)
                {
                    baseRoofCrease = (baseRoofSurface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease);
                }
                BeamRafter beamRafter;
                if (baseRoofCrease != null)
                {
                    // Under a crease the rafter gets the localized rafter name and, when crease
                    // properties exist, the crease's rafter height and width.
                    baseNcBeamProperties.Bough.Name = ResourceHelper.GetString("strRafter");
                    RoofCreaseProperties roofCreaseProperties = baseRoofCrease.BaseProps as RoofCreaseProperties;
                    if (roofCreaseProperties != null)
                    {
                        baseNcBeamProperties.Height = roofCreaseProperties.Data.Rafter.Height;
                        baseNcBeamProperties.Width = roofCreaseProperties.Data.Rafter.Width;
                    }
                }
                if (baseRoofCrease == null)
                {
                    beamRafter = new BeamRafter(base.Document, beamMatrix, base.AxisLength, baseNcBeamProperties);
                }
                else
                {
                    beamRafter = baseRoofCrease.CreateRafter(base.Document, beamMatrix, base.AxisLength, baseNcBeamProperties);
                }
                if (beamRafter != null)
                {
                    beamRafter.multiTool3D = this;
                    if (beamRafter.ShowDialog(Torvolio.CyCore.Application.MDIParent as IWin32Window) == DialogResult.OK)
                    {
                        this.P2 = this.TargetPoint;
                        axis = new Line3(this.P1, this.P2);
                        beamMatrix = this.GetBeamMatrix(axis);
                        // Stand-alone rafter: an insert undo entry is added before its tree goes
                        // into the document.
                        if (baseRoofCrease == null)
                        {
                            beamRafter = new BeamRafter(base.Document, beamMatrix, base.AxisLength, baseNcBeamProperties);
                            beamRafter.ConstructSolidGeometry();
                            beamRafter.AddUndoEntry(Document.UndoMode.ModifyDocument, Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Insert);
                            beamRafter.InsertTreeToDocument(TreeArgs.defaultTreeArgs, base.foil, true);
                        }
                        else
                        {
                            // Crease path: an undo entry recording the crease as deleted is closed
                            // before the crease is removed. The crease then gets its new children
                            // and is inserted again.
                            BeamRafter beamRafter2 = baseRoofCrease.CreateRafter(base.Document, beamMatrix, base.AxisLength, baseNcBeamProperties);
                            TreeUndoEntry treeUndoEntry = new TreeUndoEntry(base.document, Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Delete, this.undoText);
                            treeUndoEntry.AddUndoElement(baseRoofCrease);
                            treeUndoEntry.CloseEntry();
                            baseRoofCrease.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                            // TerminateBeams takes the existing rafters and the new one. It
                            // returns rays for the rafters to build and fills redundancyLst with
                            // positions for trimmer joints.
                            BaseObjectCollList existingRafters = ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel(baseRoofCrease, typeof(BeamRafter), true);
                            RoofStaticalStructure roofStaticalStructure = new RoofStaticalStructure(baseRoofCrease.FindParent(typeof(BaseRoofShape)) as AECRoofElement);
                            BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
                            baseObjectCollList.Add(beamRafter2);
                            RayXYZArray redundancyLst = new RayXYZArray();
                            foreach (RayXYZ rayXYZ in roofStaticalStructure.TerminateBeams(baseRoofCrease, existingRafters, baseObjectCollList, redundancyLst).Rays)
                            {
                                // Each ray's tag supplies the parent beam and the node that the
                                // new rafter's properties are derived from.
                                ab.RafterBeamInfo ncRafterJoint = rayXYZ.Tag as ab.RafterBeamInfo;
                                BaseNcBeamProperties properties = new BaseNcBeamProperties(ncRafterJoint.parentBeam.BeamProperties, ncRafterJoint.ncNode);
                                BeamRafter beamRafter3 = baseRoofCrease.CreateRafter(document, properties);
                                beamRafter3.Document = base.Document;
                                beamRafter3.ConstructSolidGeometry();
                                baseRoofSurface.AddChildElement(beamRafter3, false);
                            }
                            if (redundancyLst.Count > 0)
                            {
                                foreach (RayXYZ rayXYZ2 in redundancyLst.Rays)
                                {
                                    // Each redundant position becomes a trimmer joint, built from
                                    // the parent element and location in its tag and attached to
                                    // the roof surface.
                                    ab.TrimmerInfo trimmerJoint = rayXYZ2.Tag as ab.TrimmerInfo;
                                    BaseNcBeamProperties properties2 = new BaseNcBeamProperties(BeamTrimmerJoint.GetBaseCreationNcBeamProperties(trimmerJoint.ParentAECElement, trimmerJoint.location), trimmerJoint.ncNode);
                                    BeamTrimmerJoint beamTrimmerJoint = new BeamTrimmerJoint(document, properties2);
                                    beamTrimmerJoint.Document = base.Document;
                                    beamTrimmerJoint.ConstructSolidGeometry();
                                    baseRoofSurface.AddChildElement(beamTrimmerJoint, false);
                                }
                            }
                            // Geometry is rebuilt only after all children are attached, and then
                            // the crease is reinserted.
                            baseRoofCrease.ConstructSolidGeometry();
                            baseRoofCrease.InsertTreeToDocument(TreeArgs.defaultTreeArgs, base.foil, true);
                        }
                        // The preview rafter's properties become the template for the next rafter.
                        this.mBeamProperties.CopyValuesFrom(beamRafter.BeamProperties);
                        result = true;
                        return result;
                    }
                }
                result = false;
            }
            catch
            {
                result = false;
            }
            finally
            {
                if (viewMansDisabled)
                {
                    base.Document.EnableAllViewMans(true);
                }
            }
            return result;
        }
        /// <summary>
        /// Moves the BeamHeader into Orthoganlly
        /// </summary>
        /// <returns>True on success, else False</returns>
        public bool DistanceToPlane(double distance)
        {
            // Shifts P1 and the target by distance along the reference plane normal, leaving P2
            // and P3 in place. Example: distance 0.1 with normal (0, 0, 1) raises both points by
            // 0.1.
            Vector3 value = this.Referenceplane.Normal * distance;
            this.P1.Translate(value);
            this.TargetPoint.Translate(value);
            return true;
        }
        /// <summary>
        /// Calculates reference edge for rafter projection
        /// </summary>
        /// <param name="rSurface"></param>
        /// <returns></returns>
        public static Line3 GetRefEdgeFromRoofSurface(BaseRoofSurface rSurface)
        {
            // Returns null when the surface has no crease above it, when the crease lacks crease
            // properties, or when an exception occurs, which is logged.
            Line3 result;
            try
            {
                BaseRoofCrease baseRoofCrease = rSurface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                if (baseRoofCrease != null)
                {
                    RoofCreaseProperties roofCreaseProperties = baseRoofCrease.BaseProps as RoofCreaseProperties;
                    if (roofCreaseProperties == null)
                    {
                        result = null;
                        return result;
                    }
                    // Trapezoidal dormer crease: edge 4 of the roof surface is oriented to run
                    // upward and lifted by the roof's level Z. The line perpendicular to it in the
                    // crease's local XY is returned.
                    if (roofCreaseProperties.Data.CreaseReference is CyDormerCreaseTrapezoidal)
                    {
                        double levelZ = ((baseRoofCrease.FindParent(typeof(BaseRoofShape)) as BaseRoofShape) as AECRoofElement).GetLevelZ();
                        CyRoofEdge cyRoofEdge = rSurface.RoofSurface.FindEdge(4);
                        Matrix34 global = baseRoofCrease.GetGlobalMatrix();
                        Matrix34 matrix = Matrix34.Invert(global);
                        Line3 axis = new Line3(cyRoofEdge, cyRoofEdge.P2);
                        if (cyRoofEdge.P2.z < cyRoofEdge.z)
                        {
                            // After the swap, p1 is the lower end of the edge.
                            axis = new Line3(cyRoofEdge.P2, cyRoofEdge);
                        }
                        axis.Translate(0.0, 0.0, levelZ);
                        RayXYZ rayXYZ = new RayXYZ(true, axis.p1, axis.p2);
                        rayXYZ = RayXYZ.TransCoordinates(rayXYZ, matrix);
                        // In crease coordinates a direction (x, y, z) becomes (-y, x, 0); for
                        // example, (0, 2, 1) becomes (-2, 0, 0). The origin stays the same, and
                        // the ray then goes back to global coordinates.
                        RayXYZ rayXYZ2 = new RayXYZ(false, rayXYZ.Org, new Vector3(-rayXYZ.Dir.y, rayXYZ.Dir.x, 0.0));
                        rayXYZ2 = (RayXYZ.TransCoordinates(rayXYZ2, global) as RayXYZ);
                        result = new Line3(rayXYZ2.Org, rayXYZ2.End);
                        return result;
                    }
                    else
                    {
                        // Other creases: a line from the crease origin along its local X axis. Its
                        // length is that of the section's reference edge, or 1.0 when there is no
                        // section.
                        Matrix34 global = baseRoofCrease.GetGlobalMatrix();
                        double length = 1.0;
                        BaseRoofSection baseRoofSection = baseRoofCrease.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
                        if (baseRoofSection != null)
                        {
                            length = baseRoofSection.SectionProperties.Data.ReferenceEdge.Length;
                        }
                        result = new Line3(global.Origin, global.MultPointX(length));
                        return result;
                    }
                }
                result = null;
                return result;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                result = null;
            }
            return result;
        }

        /// <summary>
        /// Builds the world matrix for a beam along axis from the begin and end sides, height
        /// position, canting and support height. It also stores the resulting length in axisLenght.
        /// </summary>
        public override Matrix34 GetBeamMatrix(Line3 axis)
        {
            // Without a reference plane, one is built from the axis itself, and this replaces both
            // plane matrices that the rest of the tool uses.
            if (this.referencePlanePN == null)
            {
                this.referencePlaneMatrix = Matrix34.FromTwoPoints(axis.p1, axis.p2);
                this.referencePlaneMatrixInvers = Matrix34.Invert(this.referencePlaneMatrix);
            }
            double beginOffset = 0.0;
            double endOffset = 0.0;
            // Left and right shift an end by half the cross-section width to either side, and
            // center leaves it. Example: width 0.2 with begin left and end right gives -0.1 and
            // +0.1.
            switch (ToolBeamBase.mPlacePosBegin)
            {
                case ePlacePosTyp.left:
                    beginOffset = -this.CrossSectionWidth / 2.0;
                    break;
                case ePlacePosTyp.right:
                    beginOffset = this.CrossSectionWidth / 2.0;
                    break;
            }
            switch (ToolBeamBase.mPlacePosEnd)
            {
                case ePlacePosTyp.left:
                    endOffset = -this.CrossSectionWidth / 2.0;
                    break;
                case ePlacePosTyp.right:
                    endOffset = this.CrossSectionWidth / 2.0;
                    break;
            }
            Matrix34 matrix = null;
            Vector3 v = this.referencePlaneMatrixInvers.MultPoint(axis.p1);
            Vector3 v2 = this.referencePlaneMatrixInvers.MultPoint(axis.p2);
            Vector3 vector = v2 - v;
            // Length of the axis projected onto the plane's XY. A value near zero means the axis
            // runs along the plane normal, in which case the side offsets are skipped.
            double value = Util.Sqrt(vector.x * vector.x + vector.y * vector.y);
            if (value > 1E-08)
            {
                v.z = 0.0;
                v2.z = 0.0;
                double tiltAngle = 0.0;
                if (ToolBeamBase.mPlacePosBegin != ToolBeamBase.mPlacePosEnd)
                {
                    // Opposite sides make the beam cross the picked line diagonally, so its
                    // direction is tilted. Example: offsets -0.1 and +0.1 over a projected length
                    // of 4 give a ratio of 0.05 and a tilt of about 0.05 radians. A ratio with
                    // magnitude 1 or more lies outside asin's range and uses π/2.
                    double tiltRatio = (endOffset - beginOffset) / value;
                    if (Util.Abs(tiltRatio) < 1.0)
                    {
                        tiltAngle = Util.ASin(tiltRatio);
                    }
                    else
                    {
                        tiltAngle = 1.5707963267948966;
                    }
                }
                else
                {
                    tiltAngle = 0.0;
                }
                double axisAngle = Util.Atan2(vector.y, vector.x);
                Matrix34 a = Matrix34.RotationZ(Math.Cos(-axisAngle), Math.Sin(-axisAngle));
                double cosTilt = Util.Cos(tiltAngle);
                double sinTilt = Util.Sin(tiltAngle);
                // The shifts are perpendicular to the axis, tilted by the tilt angle and turned by
                // the axis angle. Begin moves by beginOffset and end by endOffset. Because z was
                // dropped, the stored length is measured in the plane.
                Vector3 beginShift = new Vector3(beginOffset * -sinTilt, beginOffset * cosTilt, 0.0);
                Vector3 endShift = new Vector3(-endOffset * -sinTilt, -endOffset * cosTilt, 0.0);
                beginShift = a.MultNormalNotNormalize(beginShift);
                endShift = a.MultNormalNotNormalize(endShift);
                Line3 axis2 = new Line3(v + beginShift, v2 - endShift);
                matrix = Matrix34.FromTwoPoints(axis2.p1, axis2.p2);
                this.axisLenght = axis2.Length;
            }
            else
            {
                // Axis along the plane normal: the matrix comes from the unshifted points, and the
                // full 3D length is stored.
                matrix = Matrix34.FromTwoPoints(v, v2);
                this.axisLenght = axis.Length;
            }
            // Height and canting are applied in the axis frame. The matrix is taken into that
            // frame with the inverse of v4, moved along Z, rotated about X and taken back.
            // Example: a height value of 1 with a cross-section height of 0.24 gives an offset of
            // 0.12.
            if (Util.Abs(ToolBeamBase.mRotationX) > 1E-08 || (int)ToolBeamBase.mPlacePosHeight > 0)
            {
                double v3 = 0.5 * this.CrossSectionHeight * (int)ToolBeamBase.mPlacePosHeight;
                Matrix34 v4 = Matrix34.FromTwoPoints(v, v2);
                Matrix34 matrix2 = Matrix34.Invert(v4);
                matrix *= matrix2;
                matrix *= Matrix34.Translation(0.0, 0.0, v3);
                matrix *= Matrix34.RotationX(-ToolBeamBase.mRotationX);
                matrix *= v4;
            }
            // The support height is applied last in plane coordinates, and the reference plane
            // matrix then maps the result to world space.
            return matrix * Matrix34.Translation(0.0, 0.0, this.mSuppHeight) * this.referencePlaneMatrix;
        }

        /// <summary>
        /// Q cycles the begin side, E the end side, and W cycles the begin side and copies it to
        /// the end. U cants by 90 degrees and Z cycles the height. Other keys return false, so the
        /// cursor is not redrawn.
        /// </summary>
        public override bool ChangeCursorStyle(Keys keyCode)
        {
            bool changed = false;
            Trace.WriteLine("Crtl - " + keyCode.ToString());
            switch (keyCode)
            {
                case Keys.Q:
                    changed = this.ChangePlacePoint(ref ToolBeamBase.mPlacePosBegin);
                    break;
                case Keys.E:
                    changed = this.ChangePlacePoint(ref ToolBeamBase.mPlacePosEnd);
                    break;
                case Keys.W:
                    changed = this.ChangePlacePoint(ref ToolBeamBase.mPlacePosBegin);
                    ToolBeamBase.mPlacePosEnd = ToolBeamBase.mPlacePosBegin;
                    break;
                case Keys.U:
                    changed = this.Canting(90.0);
                    break;
                case Keys.Z:
                    changed = this.MoveZ();
                    break;
            }
            return changed;
        }
        public override void Menu_CancelClick(object sender, EventArgs e)
        {
            // The views are reset before the tool is popped with Cancel.
            this.UpdateAllViews(ViewUpdateReason.ResetView);
            base.document.ToolStack.Pop(Result.Cancel);
        }
        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            Result result = base.OnKeyDown(sender, e, viewMap);
            // Escape returns Complete whatever the base returned. Other keys are tried as
            // placement changes only once points exist, and a change redraws the cursor in every
            // view.
            if (e.KeyCode == Keys.Escape)
            {
                return Result.Complete;
            }
            if (this.Count > 0 && base.Count >= 1 && this.ChangeCursorStyle(e.KeyCode))
            {
                this.ShowCursorInAllViews();
            }
            return result;
        }
        #endregion Methods

        #region Properties

        /// <summary>
        /// Backed by a static field, so setting it on one tool changes it for every instance.
        /// </summary>
        public ePlacePosTyp PlacePosBegin
        {
            get { return ToolBeamBase.mPlacePosBegin; }
            set { ToolBeamBase.mPlacePosBegin = value; }
        }

        public ePlacePosTyp PlacePosEnd
        {
            get { return ToolBeamBase.mPlacePosEnd; }
            set { ToolBeamBase.mPlacePosEnd = value; }
        }

        public ePlacePosHeightTyp PlacePosHeight
        {
            get { return ToolBeamBase.mPlacePosHeight; }
            set { ToolBeamBase.mPlacePosHeight = value; }
        }

        /// <summary>
        /// Unlike the placement properties this one is per-instance, and GetBeamMatrix reads it.
        /// </summary>
        public double SuppHeight
        {
            get { return this.mSuppHeight; }
            set { this.mSuppHeight = value; }
        }
        #endregion Properties
    }
}
