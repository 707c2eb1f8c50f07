/*
 * Polygon tool that cuts a hole into an existing BaseSolarArea. The target area arrives in
 * OnDataReceived, which also locks point input to the plane of the area's contour and loads the
 * edge offset Distance from the area's application config category. When the ToolPolygon base
 * reports completion through TransferPoint, Finish or OnKeyDown, TryAreaChange offsets the drawn
 * polygon, cuts it from the contour and rebuilds the area. If the change succeeds the tool returns
 * NextTool; if it is rejected, the points are cleared so the user can draw again. CreatePolygon
 * supplies an offset preview polygon through IPolyAreaToolExtended.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CaltaRa;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    public class ToolAreaHolePolygon : ToolPolygon, IPolyAreaToolExtended
    {
        #region Members

        /// <summary>
        /// Null until OnDataReceived gets a BaseSolarArea. While it is null, TryAreaChange returns
        /// false, so a finished polygon is only cleared.
        /// </summary>
        private BaseSolarArea mArea;
        /// <summary>
        /// Edge offset passed to MoveEdgesParallel. It stays 0 unless the config category or the
        /// Distance setter changes it.
        /// </summary>
        private double mDistance = 0;

        #endregion

        #region Constructors

        public ToolAreaHolePolygon(Document doc, BFoil foil)
            : base(doc, foil, Strings.strToolAreaHole, null, ExclusiveMode.Success, PolyType.Line)
        {
            // Points are not forced onto the working plane. OnDataReceived pushes the area's own
            // plane as the constraint instead.
            restrictToWorkingPlane = false;
        }

        #endregion

        public override Result Finish(bool aborted)
        {
            // The base result is kept and returned only for an aborted finish. Otherwise the
            // outcome depends on TryAreaChange.
            Result res = base.Finish(aborted);
            if (!aborted)
            {
                if (TryAreaChange())
                    return Result.NextTool;
                else
                {
                    // A rejected hole clears the polygon and returns GoOn, which keeps the tool
                    // active for a new outline.
                    Poly.Points.Clear();
                    return Result.GoOn;
                }
            }
            return res;
        }

        protected override Result TransferPoint(Vector3 point)
        {
            // Kind compares result categories, so any NextTool-kind result from the base counts as
            // a closed polygon, but only when Poly is valid.
            if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Result.NextTool) && Poly.IsValid)
            {
                if (TryAreaChange())
                    return Result.NextTool;
                else
                {
                    Poly.Points.Clear();
                    return Result.Success;
                }
            }
            else if (Count == 1)
                optionsControl = new DistanceOptionsControl(this);
            return Result.Success;
        }

        public override void OnDataReceived(Result result)
        {
            if (resultingObject is BaseSolarArea)
            {
                mArea = resultingObject as BaseSolarArea;
                // The same plane is used later by TryAreaChange and CreatePolygon.
                referencePlane = mArea.Props.Contour.GetPolygonPlane();

                // Earlier constraints are dropped so that only the area plane constrains new
                // points.
                ToolConstraintStack.Clear();
                ToolConstraintStack.Push(new ToolConstraintPlane(referencePlane));

                // If the category is missing, mDistance keeps its current value. If the key is
                // missing, it falls back to 0.
                string catName = GlobalConfig.GetCategoryName(CyConfigCategoryType.Application, mArea.Props);
                CyConfigCategory cat = GlobalConfig.Categories[catName];
                if (cat != null)
                    mDistance = cat.GetValue<double>("Distance", 0);

                cursor = new Flat.Cursors.CursorArea(this, true);
            }
            base.OnDataReceived(result);
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            Result res = base.OnKeyDown(sender, e, viewMap);
            if (ToolStack.Kind(res) == ToolStack.Kind(Result.NextTool))
            {
                if (TryAreaChange())
                    return Result.NextTool;
                else
                {
                    Poly.Points.Clear();
                    return Result.GoOn;
                }
            }
            return res;
        }

        #region IPolyAreaToolExtended Members

        /// <summary>
        /// Returns null before the first point. Otherwise it returns a copy of Poly plus the
        /// optional cursor point. With exactly two points, only edge 0 is shifted (for example, one
        /// placed point and the cursor point). With three or more points forming a valid polygon,
        /// all edges are shifted. Any other copy is returned unshifted.
        /// </summary>
        public Poly3 CreatePolygon(Vector3 point)
        {
            if (Poly.PointCount > 0)
            {
                Poly3 tmp = new Poly3(Poly);
                if (point != null)
                    tmp.Points.Add(new Vector3(point));

                if (tmp.PointCount == 2)
                {
                    if (referencePlane == null)
                        referencePlane = Plane.planeXY;

                    tmp.MoveEdgeParallel(0, mDistance, referencePlane);
                }
                else if (tmp.IsValid)
                    tmp.MoveEdgesParallel(mDistance, referencePlane);

                return tmp;
            }
            return null;
        }

        public double Distance
        {
            get { return mDistance; }
            set { mDistance = value; }
        }

        public SolarAreaProperties AreaProps
        {
            get { return mArea != null ? mArea.Props : null; }
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Works on copies: Poly is offset and trimmed, and the contour is cut inside a Poly3Ex
        /// built from it. The area is changed only after validity, self-intersection and TryCut all
        /// pass.
        /// </summary>
        private bool TryAreaChange()
        {
            if (mArea == null)
                return false;

            // Falls back to the contour plane when referencePlane was never set.
            if (referencePlane == null)
                referencePlane = mArea.Props.Contour.GetPolygonPlane();

            Poly3 poly = new Poly3(Poly);
            poly.RemoveUnnecessaryPoints();
            poly.MoveEdgesParallel(mDistance, referencePlane);

            Poly3Ex poly3Ex = new Poly3Ex(mArea.Props.Contour);
            if (!poly.IsValid || poly.IsSelfIntersecting || !SolarPlants.TryCut(poly3Ex, poly))
                return false;

            try
            {
                // InitializeUpdate and FinalizeUpdate bracket the edit. FinalizeUpdate runs even if
                // an exception occurs in between; the exception is logged.
                bool initUpdate = mArea.InitializeUpdate();
                try
                {
                    mArea.Props.Contour.CopyValuesFrom(poly3Ex);
                    // The transformation is reset and then moved to the centre of the first
                    // contour of the cut result, before the rebuild.
                    mArea.Transformation.Reset();
                    mArea.Transformation.MoveTo(poly3Ex.Contours[0].GetCenter());
                    mArea.Rebuild(true);
                }
                finally
                {
                    mArea.FinalizeUpdate(initUpdate);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
            // Returns true only if the update completed without an exception.
            return true;
        }

        #endregion
    }
}
