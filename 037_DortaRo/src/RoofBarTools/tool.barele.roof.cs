/*
 * A rafter tool working on a picked roof surface. After a pick, the surface polygon is moved into
 * the local frame of the reference plane. On each cursor move, a ray through the cursor along
 * local +Y is clipped against that polygon to preview P1, P2 and the axis lines. A click repeats
 * the clip at the target point, inserts a bar from the lowest to the highest clipped point and
 * resets the tool. The base pick handler calls SetReferencePlane, which this class overrides, so
 * the plane matrices exist before OnDataReceived here transforms the polygon.
 */
namespace RoofBarTools
{
    using System.Collections.Generic;
    using ResourceHelper = Torvolio.PlugIns.RoofConsEx.ResourceHelper;
    using System.Windows.Forms;
    using FenviVan.MelvaTix;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyNcStruct;
    using Torvolio.CyNcStruct.Lib3D;
    using Torvolio.PlugIns.RoofConsEx;
    using DortaRo;
    using DortaRo.Common.Tools;
    using DortaRo.Common.Tools.Roof;
    using DortaRo.Elements.BarElements;
    using DortaRo.Tools.BarElements;

    internal class RoofRafterTool : global::DortaRo.Tools.BarElements.ToolRoofBarBase
    {
        /// <summary>
        /// Starts empty and is passed as the extra property list to each InsertBar call.
        /// </summary>
        Torvolio.CyCore.Collections.BasePropertiesCollList rafterPropsExList = new Torvolio.CyCore.Collections.BasePropertiesCollList();
        /// <summary>
        /// Counts clicks since the last reset; ResetTool and a new surface pick set it to 0.
        /// </summary>
        int stepCount = 0;
        /// <summary>
        /// The picked surface polygon in the plane's local frame, where GetRafterAxis casts its
        /// rays at z 0.
        /// </summary>
        Torvolio.CyMath.Geo3D.Poly3 localSurfacePoly;
        public RoofRafterTool(Torvolio.CyCore.Document doc,
           Torvolio.CyCore.BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Torvolio.CyCore.Tools.Tool.ExclusiveMode exclusiveMode, global::DortaRo.Elements.BarElements.BarBaseProperties barProps) :
           base(doc, foil, undoText, cursor, exclusiveMode, barProps)
        {
            this.ResetTool();
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            return base.OnKeyDown(sender, e, viewMap);
        }

        public override void SetStatusbarText()
        {
            base.SetStatusbarText();
            // Shows the first-point prompt in two cases: a 2D view with no plane, or an existing
            // plane before any click.
            if (base.referencePlane == null)
            {
                if (base.CurrentViewMap is ViewMap2D)
                {
                    Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBarEleEnterPoint1");
                }
            }
            else if (this.stepCount == 0)
            {
                Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strBarEleEnterPoint1");
            }
        }

        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);

            try
            {
                // Cleared on every cursor move so only the current preview's axes remain. With no
                // plane or no clip result it stays empty.
                this.AxisList.Clear();
                if (base.referencePlane != null)
                {
                    // Maps the cursor target into the plane's local frame, where localSurfacePoly
                    // is held, before clipping.
                    Vector3 v = this.ReferenceplaneMatrixInvers.MultPoint(base.TargetPoint);

                    Vector3 p1, p2;
                    Line3List axisList;
                    if (this.GetRafterAxis(v, out p1, out p2, out axisList))
                    {
                        base.P1 = p1;
                        base.P2 = p2;
                        base.targetPoint.CopyValuesFrom(p2);
                        base.AxisList.AddRange(axisList);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Builds a ray at (p0.x, p0.y, 0) with direction (0, 1, 0), clips it against
        /// localSurfacePoly with an empty hole list, and returns each clipped segment in world
        /// coordinates in lineList. p1 and p2 are the world points with the smallest and largest
        /// local Y over all segment ends. Example: segments from y 0 to 2 and from 3 to 5 give p1
        /// at y 0 and p2 at y 5, spanning the gap. A null clip result returns false with zero
        /// vectors.
        /// </summary>
        bool GetRafterAxis(Vector3 p0, out Vector3 p1, out Vector3 p2, out Line3List lineList)
        {
            lineList = new Line3List();
            RayXYZArray ray = new RayXYZArray();
            ray.Add(new RayXYZ(p0.x, p0.y, 0, 0, 1, 0));
            RayXYZArray axisList = FenviVan.MelvaTix.GeoTools.AxisClipping.ClippAxisList(ray, this.localSurfacePoly, new Poly3List());
            if (axisList != null)
            {
                Vector3 minPt = new Vector3(axisList.Item(0).Org);
                Vector3 maxPt = new Vector3(axisList.Item(0).End);
                foreach (RayXYZ path in axisList.Rays)
                {
                    lineList.Add(new Torvolio.CyMath.Geo3D.Line3(this.ReferenceplaneMatrix.MultPoint(path.Org), this.ReferenceplaneMatrix.MultPoint(path.End)));

                    if (path.Org.y < minPt.y) minPt.CopyValuesFrom(path.Org);
                    if (path.End.y < minPt.y) minPt.CopyValuesFrom(path.End);
                    if (path.Org.y > maxPt.y) maxPt.CopyValuesFrom(path.Org);
                    if (path.End.y > maxPt.y) maxPt.CopyValuesFrom(path.End);
                }

                p1 = this.ReferenceplaneMatrix.MultPoint(minPt);
                p2 = this.ReferenceplaneMatrix.MultPoint(maxPt);
                return true;
            }

            p1 = new Vector3();
            p2 = new Vector3();
            return false;
        }

        public override void OnDataReceived(Tool.Result result)
        {
            base.OnDataReceived(result);

            if (resultingObject is ToolSelectRoofSurfaces)
            {
                // A new pick restarts the click count and switches the cursor to bar mode.
                this.stepCount = 0;
                this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.empty;
                this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.barEle | Cursor3dUniversalFlags.crosswire;

                // Copies the world polygon and moves it into the local frame with the inverse
                // plane matrix, which the base handler has just set.
                this.localSurfacePoly = new Poly3(this.currSurfacePoly);
                this.localSurfacePoly.Transform(new Matrix4(this.ReferenceplaneMatrixInvers));
            }
        }

        /// <summary>
        /// Ignores point and builds the plane from the stored surface polygon, with origin Normal *
        /// D and that normal. It caches the world-to-plane matrix and its inverse, then sets
        /// explizitOrigin. Returns false when no element was picked or when any step throws.
        /// </summary>
        protected override bool SetReferencePlane(Vector3 point)
        {
            try
            {
                if (this.currAecElement != null)
                {
                    Plane plane = this.currSurfacePoly.GetPolygonPlane();
                    Referenceplane = new Torvolio.CyMath.PlanePN(plane.Normal * plane.D, plane.Normal);

                    this.ReferenceplaneMatrixInvers = this.referencePlane.CreateInverseMatrix();
                    this.ReferenceplaneMatrix = Torvolio.CyMath.Matrix34.Invert(this.ReferenceplaneMatrixInvers);

                    explizitOrigin = true;
                    return true;
                }

                return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// A click with no plane only builds the plane and cursor and asks GetPlaneNextStep for the
        /// next step. A click with a plane clips at the target point and inserts a bar if a span is
        /// found. The tool is reset whether or not a bar was inserted. Any exception returns ERROR.
        /// </summary>
        protected override Result TransferPoint(Vector3 point)
        {
            try
            {
                // Counted before the base call, so on the first click stepCount is already 1.
                this.stepCount++;
                base.TransferPoint(point);

                if (this.Referenceplane == null)
                {
                    this.SetReferencePlane(point);

                    this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.empty;
                    this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.crosswire;

                    this.GetPlaneNextStep(ref this.stepCount);
                }
                else if (this.stepCount > 0)
                {
                    SetTargetPoint(this.CurrentViewMap as ViewMapGeo);

                    Vector3 v = this.ReferenceplaneMatrixInvers.MultPoint(base.TargetPoint);

                    Vector3 p1, p2;
                    Line3List axisList;
                    if (this.GetRafterAxis(v, out p1, out p2, out axisList))
                    {
                        base.P1 = p1;
                        base.P2 = p2;

                        this.InsertBar(true, this.rafterPropsExList);
                    }

                    // Because the reset clears Referenceplane, the next click first rebuilds the
                    // plane from the stored surface before another rafter can be placed.
                    return ResetTool();
                }

                return Result.CONTINUE;
            }
            catch
            {
                return Result.ERROR;
            }
        }

        /// <summary>
        /// The new bar's length comes from AxisLength.
        /// </summary>
        protected override BarBaseElement NewBarElement(Matrix34 barEleMat, BarBaseProperties currProps)
        {
            return new BarBaseElement(base.Document, barEleMat, this.AxisLength, currProps);
        }

        /// <summary>
        /// Both insert hooks are empty, so this tool adds no steps before or after document
        /// insertion.
        /// </summary>
        protected override void OnBeforeInsertToDocument(AECElement aec)
        {
        }

        protected override void OnAfterInsertToDocument(AECElement aec)
        {
        }

        /// <summary>
        /// Clears the points, target, polygon, plane and edge, zeroes the count and sets the cursor
        /// back to surface picking. It always returns CONTINUE, so callers can return its result
        /// directly.
        /// </summary>
        Result ResetTool()
        {
            P1 = null;
            P2 = null;
            P3 = null;
            this.TargetPoint = null;
            this.stepCount = 0;

            this.Poly.Points.Clear();

            this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.empty;
            this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.surfaceUnderCursor;

            this.Referenceplane = null;
            this.RefEdge = null;

            return Result.CONTINUE;
        }
    }
}
