/*
 * Two-point rectangle variant of the hole tool. Once a BaseSolarArea arrives in OnDataReceived,
 * the second corner produces a rectangle on the area's plane, offset by Distance. That rectangle
 * is cut from the area contour, and the area is rebuilt around the first contour's centre. A
 * rectangle that is invalid, self-intersecting or cannot be cut resets the corners and keeps the
 * tool running. Otherwise the tool ends with NextTool, including when the update throws and the
 * exception is only logged.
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
    public class ToolAreaHoleRectangle : ToolRectangle, IPolyAreaToolExtended
    {
        #region Members

        /// <summary>
        /// Set from the area contour in OnDataReceived, or lazily in TransferPoint. It is exposed
        /// read-only through ReferencePlane.
        /// </summary>
        private Plane referencePlane;
        private BaseSolarArea mArea;
        /// <summary>
        /// Edge offset for the rectangle. It comes from the area's config category and can be
        /// changed through Distance.
        /// </summary>
        private double mDistance = 0;

        #endregion

        #region Constructors

        public ToolAreaHoleRectangle(Document doc, BFoil foil)
            : base(doc, foil, Strings.strToolAreaHole, null, ExclusiveMode.Success, 2, RectType.Rectangle2Point)
        {
            // Input is constrained to the area plane by OnDataReceived instead of to the working
            // plane.
            restrictToWorkingPlane = false;
        }

        #endregion

        /// <summary>
        /// Null until an area has been received or TransferPoint has needed the plane.
        /// </summary>
        public Plane ReferencePlane { get { return referencePlane; } }

        protected override Result TransferPoint(Vector3 point)
        {
            Result res = base.TransferPoint(point);
            // Acts only when the base reports a finished rectangle, both corners exist, and a
            // target area is known. Without an area, the else branch just returns Success.
            if (ToolStack.Kind(res) == ToolStack.Kind(Result.NextTool) && Points.Count >= 2 && mArea != null)
            {
                if (referencePlane == null)
                    referencePlane = mArea.Props.Contour.GetPolygonPlane();

                // The two points are treated as opposite corners of a rectangle lying in the plane
                // with this normal.
                Poly3 poly = Poly3.CreateShapeRectangular(new Vector3(Points[0]), new Vector3(Points[1]), referencePlane.Normal);
                poly.MoveEdgesParallel(mDistance, referencePlane);

                Poly3Ex poly3Ex = new Poly3Ex(mArea.Props.Contour);
                if (!poly.IsValid || poly.IsSelfIntersecting || !SolarPlants.TryCut(poly3Ex, poly))
                {
                    // Both Points and Count are reset so that the next click starts a fresh
                    // rectangle.
                    Points.Clear();
                    Count = 0;
                    return Result.Success;
                }

                try
                {
                    bool initUpdate = mArea.InitializeUpdate();
                    mArea.Props.Contour.CopyValuesFrom(poly3Ex);
                    mArea.Transformation.Reset();
                    mArea.Transformation.MoveTo(poly3Ex.Contours[0].GetCenter());
                    mArea.Rebuild(true);
                    mArea.FinalizeUpdate(initUpdate);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
                // NextTool is reached after a successful update and also after a logged exception.
                return Result.NextTool;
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
                // The contour plane is used both as the input constraint and for building
                // rectangles.
                referencePlane = mArea.Props.Contour.GetPolygonPlane();

                ToolConstraintStack.Clear();
                ToolConstraintStack.Push(new ToolConstraintPlane(referencePlane));

                string catName = GlobalConfig.GetCategoryName(CyConfigCategoryType.Application, mArea.Props);
                CyConfigCategory cat = GlobalConfig.Categories[catName];
                if (cat != null)
                    mDistance = cat.GetValue<double>("Distance", 0);

                cursor = new Cursors.CursorArea(this, true);
            }
            base.OnDataReceived(result);
        }

        #region IPolyAreaToolExtended Members

        /// <summary>
        /// The preview exists only while exactly one corner is fixed and the cursor point differs
        /// from it, so a zero-size rectangle is never built. Without an area, the preview uses
        /// planeXY.
        /// </summary>
        public Poly3 CreatePolygon(Vector3 point)
        {
            if (Points.Count == 1 && point != null && !Points[0].NearEqual(point))
            {
                if (referencePlane == null)
                    referencePlane = Plane.planeXY;

                Poly3 tmp = Poly3.CreateShapeRectangular(new Vector3(Points[0]), new Vector3(point), referencePlane.Normal);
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

        /// <summary>
        /// Null until OnDataReceived has supplied the area.
        /// </summary>
        public SolarAreaProperties AreaProps
        {
            get { return mArea != null ? mArea.Props : null; }
        }

        #endregion
    }
}
