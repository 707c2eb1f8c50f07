/*
 * Constrains a point dragged by a tool so that it lies on the plane of the roof that owns a
 * surface, and clamps it to that surface's local X extent. The constructor caches the roof's world
 * matrix, its inverse and the surface's bounding box once. Later, ConstrainPoint reuses that
 * cached state on every call. It casts the pointer's view ray onto the roof plane and snaps the
 * hit to the box's X bounds.
 */
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using System;
using System.Drawing;

namespace FenviVan.MelvaTix.Elements.Roof
{
    public class RoofSurfaceToolConstraint : ToolConstraint
    {
        private BConstructionalElement edgeElem;
        private BaseRoofSurface parentSurf;
        private BBox3 edgeBBox;
        private Matrix34 parentRoofWorldMatrix;
        private Matrix34 parentRoofInvWorldMatrix;

        public RoofSurfaceToolConstraint()
        { }

        public RoofSurfaceToolConstraint(AECNcNodeElement ncEle, BaseRoofSurface parentSurface)
        {
            edgeElem = ncEle;
            parentSurf = parentSurface;

            surfaceConstraintBase();
            
        }
        /// <summary>
        /// The surface must have a BaseRoofCrease ancestor; otherwise parentRoof is null and the
        /// constructor throws.
        /// </summary>
        private void surfaceConstraintBase()
        {
            BaseRoofCrease parentRoof = ((AECElement)parentSurf).FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
            parentRoofWorldMatrix = parentRoof.GetGlobalMatrix();
            parentRoofInvWorldMatrix = Matrix34.Invert(parentRoofWorldMatrix);

            // The polygon is copied so the transform leaves the surface's own polygon untouched.
            // It is moved by the inverse roof matrix so the box is in the same space that
            // ConstrainPoint later compares against.
            Poly3 surfWorldPoly = new Poly3((Poly3)parentSurf.RoofSurface);
            surfWorldPoly.Transform(new Matrix4(parentRoofInvWorldMatrix));
            edgeBBox = surfWorldPoly.GetBBox();

        }

        public override bool ConstrainPoint(Tool tool, ref Vector3 point)
        {
            try
            {
                ToolMove moveTool = tool as ToolMove;
                if (moveTool != null && moveTool.DisableZ) //no saca puntos en Z
                {
                    moveTool.DisableZ = false;
                }

                //Calcula interseccion del punto de pantalla con plano XY antes de restringir
                //Necesitamos proyectar sobre el plano 2D (sin 3D)
                Point dCPoint = tool.CurrentViewMap.WCtoDC(point);
                // The line through the point along this view direction is intersected with the
                // plane through the roof origin, normal to the roof's local Z axis.
                Ray viewRayBefore = (tool.CurrentViewMap as ViewMapGeo).GetViewRay(dCPoint);

                Vector3 WPosBefore = new PlanePN(parentRoofWorldMatrix.Origin, parentRoofWorldMatrix.MultNormalNotNormalize(Vector3.unitZ)).Intersection(point, point + viewRayBefore.direction);

                // A null hit, as when the view ray is parallel to the plane, returns false and
                // leaves the point unchanged.
                if (WPosBefore != null)
                {
                    // This tolerance also snaps points just inside an edge. For example, with the
                    // box spanning X 0 to 5, a local X of 4.9995 becomes 5. Only X is clamped.
                    double d = 0.001;
                    Vector3 edgePosBefore = parentRoofInvWorldMatrix.MultPoint(WPosBefore);
                    if (edgePosBefore.x < edgeBBox.min.x + d)
                    {
                        edgePosBefore.x = edgeBBox.min.x;
                        WPosBefore = parentRoofWorldMatrix.MultPoint(edgePosBefore);
                    }
                    else if (edgePosBefore.x > edgeBBox.max.x - d)
                    {
                        edgePosBefore.x = edgeBBox.max.x;
                        WPosBefore = parentRoofWorldMatrix.MultPoint(edgePosBefore);
                    }

                    point.CopyValuesFrom((IGeo3D)WPosBefore);
                    return true;
                }

                return false;
                 
            }
            catch (Exception e)
            {
                // Any exception is logged and reported as an unconstrained point.
                Logging.Log(this, e.StackTrace, LoggingType.Error);
                return false;
            }
        }
    }
}
