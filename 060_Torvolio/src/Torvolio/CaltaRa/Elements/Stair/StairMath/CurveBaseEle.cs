using System;
using System.Collections;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
    /// <summary>
    /// Base for one horizontal stretch of a stair curve. It covers StartX to EndX along the
    /// projected run, and subclasses supply the geometry. Most virtuals here return neutral values
    /// (false, 0, 1e100, null) so callers can treat a plain base element as having no usable
    /// geometry.
    /// </summary>
    public class CurveBaseEle
    {
        #region Member variables

        internal double __dOriginPosX;
        internal double __dOriginPosY;
        internal double __dAngle;
        internal double __dstartX;

        /// <summary>
        /// Minimum segment length for SetElement to accept a direction, and the tolerance at both
        /// spline ends in ClippSpline.
        /// </summary>
        internal const double __c_dEpsilon = 0.00000001;
        /// <summary>
        /// Shortest range ClippSpline accepts when testEleOnSpline is set. Narrower clipped ranges
        /// give null.
        /// </summary>
        internal const double __c_ShortestTreadLength = 0.02;

        internal object __objTag;

        internal CurveBaseEle __priorChainLink;
        internal CurveBaseEle __nextChainLink;

        internal bool __closedPolyline;

        /// <summary>
        /// Set on flights too short to keep; the landing stair removes them from the chain.
        /// </summary>
        internal bool toBeEliminate;
        #endregion

        #region Constructors

        internal CurveBaseEle()
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        internal CurveBaseEle(CurveBaseEle stepEle)
        {
            setMembers(stepEle);
        }
        #endregion

        #region Members

        /// <summary>
        /// Copies geometry, tag and closed flag but not the chain links. A copy is therefore
        /// detached from the prior and next elements.
        /// </summary>
        internal void setMembers(CurveBaseEle stepEle)
        {
            this.__dAngle = stepEle.__dAngle;
            this.__dstartX = stepEle.__dstartX;
            this.__dOriginPosX = stepEle.__dOriginPosX;
            this.__dOriginPosY = stepEle.__dOriginPosY;
            this.__objTag = stepEle.__objTag;
            this.__closedPolyline = stepEle.__closedPolyline;
        }

        /// <summary>
        /// Returns a copy of this element.
        /// </summary>
        public virtual object Clone()
        {
            return new CurveBaseEle(this);
        }

        /// <summary>
        /// Sets the members of of instance.
        /// </summary>
        /// <returns>false if (x1!=x2 || y1!=y2) are not true.</returns>
        public virtual bool SetElement(double x1, double y1, double x2, double y2)
        {
            // Example: (0,0) to (3,4) gives length 5 and angle Atan2(4,3) ≈ 0.927 rad. The origin
            // is stored even when the points coincide, but the angle then keeps its previous value
            // and false is returned.
            double dx = x2 - x1;
            double dy = y2 - y1;
            double dLength = CyMath.Util.Sqrt(dx * dx + dy * dy);
            this.__dOriginPosX = x1;
            this.__dOriginPosY = y1;
            if (dLength > __c_dEpsilon)
            {
                this.__dAngle = CyMath.Util.Atan2(dy, dx);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Sets the _dStartX of our StepElement and all our followers.
        /// </summary>
        public virtual void SetStartX(double dStartX)
        {
            this.__dstartX = dStartX;
        }

        /// <summary>
        /// Returns the horizontal projected width of this StepElement.
        /// </summary>
        public virtual double GetElemLenght()
        {
            return 0f;
        }

        /// <summary>
        /// checks whether the real axle can be shifted or not.  
        /// </summary>
        internal virtual bool shiftRealAxle(double shift)
        {
            return false;
        }

        internal virtual void shiftRealAxleBy(double angle, double returnVal)
        {
        }

        /// <summary>
        /// Returns the distance along ourself where we have a slope angle of
        /// dAngle
        /// </summary>
        public virtual double GetStepDistance(double dAngle)
        {
            // 1e100 stands for "no such distance on this element", so a caller taking a minimum
            // over elements ignores the base class.
            return 1e100;
        }

        /// <summary>
        /// Returns the cordinates of point at dDistance (given in projected 
        /// length) along ourself
        /// </summary>
        /// <param name="dDistance">Distance (given in projected length) 
        /// from our start point</param>
        public virtual bool GetPositionXY(double dDistance, ref Vector2 pt)
        {
            // default implementation
            return false;
        }

        internal virtual double GetMinAngle()
        {
            return 0f;
        }

        /// <summary>
        /// Returns the maximum possible slope angle for this StepElement.
        /// </summary>
        internal virtual double GetMaxAngle()
        {
            return 0f;
        }

        internal virtual bool updateStepEleAxle(double slopeAngle, ref double shift)
        {
            return false;
        }

        internal virtual bool IntersectLineEle(Vector2 pt1, Vector2 pt2, ref double distToStepEleStartPt,
        ref Vector2 startPt, double distToExtrapolate)
        {
            return false;
        }

        internal virtual bool shiftRealAxle(double slopeAngle, double startDist, double endDist, ref double shift)
        {
            return false;
        }

        internal virtual Vector3List dissectPolyline(Vector2List polyline)
        {
            return null;
        }

        internal void CopyCurveBaseEleValuesFrom(CurveBaseEle source)
        {
            setMembers(source);
        }

        /// <summary>
        /// Whether the distance along the walking line falls on this element.
        /// </summary>
        internal virtual bool IsOnElement(double dist)
        {
            return false;
        }

        /// <summary>
        /// The 3D points of the spline part that lies on this element.
        /// </summary>
        internal virtual Vector3List CreatePointList(Vector2List baseSpline)
        {
            return null;
        }

        internal virtual void SetRadiusAndAngle(double radius, double angle)
        {
        }

        internal virtual double GetRadius()
        {
            return 0.0;
        }

        internal virtual double GetMiddleX()
        {
            return __dstartX + GetElemLenght() / 2.0;
        }

        /// <summary>
        /// The direction angle at the distance absPos along the walking line.
        /// </summary>
        internal virtual bool ComputeAngle(double absPos, ref double resAlpha)
        {
            return false;
        }

        /// <summary>
        /// Intersects the line mBase-mEinh with this element; d is the distance of the hit along
        /// the walking line.
        /// </summary>
        internal virtual bool Intersect(Vector2 mBase, Vector2 mEinh, ref double d, ref Vector2 intersectPoint, double dFitTolerance)
        {
            return false;
        }

        /// <summary>
        /// Whether the point lies on this finite element; absPos is its distance along the walking
        /// line.
        /// </summary>
        internal virtual bool ptlx_ptlyIsOnElement_finite(double ptlx, double ptly, double dFitTolerance, ref double absPos)
        {
            return false;
        }

        public static Vector2List ClippSpline(double startX, double endX, Vector2List commonSpline)
        {
            return ClippSpline(false, startX, endX, commonSpline);
        }

        /// <summary>
        /// Clips a spline.
        /// </summary>
        public static Vector2List ClippSpline(bool testEleOnSpline, double startX, double endX, Vector2List commonSpline)
        {
            double epsilon = 0.000001;

            // A single point has no segment to intersect, so fewer than two points always gives
            // null.
            if (commonSpline.Count < 2)
                return null;

            // When set, the range is first tested against the spline's x extent and trimmed to it.
            // Without it, a range outside the spline is handled by extending the first or last
            // segment.
            if (testEleOnSpline)
            {
                int lastIdx = commonSpline.Count - 1;
                if (endX < commonSpline[0].x + __c_dEpsilon)
                    return null;
                if (startX > commonSpline[lastIdx].x - __c_dEpsilon)
                    return null;
                // Trimming happens only after the out-of-range tests above. This order keeps a
                // range that merely overhangs one end, while a range lying fully outside returns
                // null.
                if (startX < commonSpline[0].x)
                    startX = commonSpline[0].x;
                if (endX > commonSpline[lastIdx].x)
                    endX = commonSpline[lastIdx].x;
                if (endX < startX + __c_ShortestTreadLength)
                    return null;
            }

            // Vertical lines at startX and endX. The clipped ends are the points where these lines
            // cross a spline segment, so the spline is assumed to advance in x.
            Line2 startLine = new Line2(startX, 0.0, startX, 1);
            Line2 endLine = new Line2(endX, 0.0, endX, 1);
            Vector2List subSpline = new Vector2List();

            // find the first point with x value after (startX+epsilon) 
            double dX = startX + epsilon;
            int fPtIndex = 0;
            for (; fPtIndex < commonSpline.Count; fPtIndex++)
            {
                if (commonSpline[fPtIndex].x > dX)
                    break;
            }
            // Example: x values 0,1,2,3 with startX 0.5 give fPtIndex 1, startIdx 0, endIdx 1, so
            // the start point is interpolated on segment 0–1.
            int startIdx = (fPtIndex - 1);

            if (startIdx < 0)
                startIdx = 0;

            int endIdx = startIdx + 1;
            // If startX lies at or past the last point, the last segment is used instead, so the
            // start point is taken on that segment.
            if (endIdx >= commonSpline.Count)
            {
                endIdx = commonSpline.Count - 1;
                startIdx = endIdx - 1;
            }
            Vector2 spP = StairCurve.GetIntersection(startLine, new Line2(commonSpline[startIdx], commonSpline[endIdx]), 1e-12);
            // No intersection, for example on a vertical segment parallel to startLine, makes the
            // whole clip fail.
            if (spP == (Vector2)null)
                return null;

            subSpline.Add(spP);

            // find the first point with x value after (endX-0.0001)
            double dBef = endX;
            double dAft = endX - 0.0001;

            // The scan starts at the start segment's end point, so every copied point lies after
            // the interpolated start. Continuing the example with endX 2.5, points 1 and 2 are
            // copied, the loop stops at index 3, and the end point is interpolated on segment 2–3.
            // The result is (0.5,…), p1, p2, (2.5,…).
            fPtIndex = endIdx;
            for (; fPtIndex < commonSpline.Count; fPtIndex++)
            {
                if (commonSpline[fPtIndex].x >= dBef)
                    break;
                if (commonSpline[fPtIndex].x < dAft)
                    subSpline.Add(commonSpline[fPtIndex].Clone() as Vector2);
            }
            int pt2Idx = fPtIndex - 1;
            endIdx = pt2Idx + 1;

            // When endX lies beyond the last point, the loop runs off the end. The indices are
            // then pulled back to the last segment.
            if (endIdx >= commonSpline.Count)
            {
                endIdx = commonSpline.Count - 1;
                pt2Idx = endIdx - 1;
            }
            // Points are cloned above, but the two interpolated end points are new objects, so the
            // result never shares vectors with commonSpline.
            spP = StairCurve.GetIntersection(endLine, new Line2(commonSpline[pt2Idx], commonSpline[endIdx]), 1e-12);
            if (spP == (Vector2)null)
                return null;
            subSpline.Add(spP);
            return subSpline;
        }

        /// <summary>
        /// Clips a spline to the range of this element.
        /// </summary>
        public virtual Vector2List ClippSpline(Vector2List commonSpline)
        {
            return ClippSpline(StartX, EndX, commonSpline);
        }

        /// <summary>
        /// Clips and adds a spline for the rail element.
        /// </summary>
        public virtual Vector2List CreateRailSplineParts(Vector2List commonSpline)
        {
            return this.ClippSpline(commonSpline);
        }

        #endregion

        #region Gettors and Stettors

        /// <summary>
        /// Next StairStep. The next StairElement in the chain.
        /// </summary>
        public CurveBaseEle NextChainLink
        {
            get
            {
                return __nextChainLink;
            }
        }

        /// <summary>
        /// The starting x value of this StepElement.
        /// </summary>
        public double StartX
        {
            get
            {
                return __dstartX;
            }
        }

        /// <summary>
        /// Derived from GetElemLenght, which is 0 in the base class, so a plain base element has
        /// EndX equal to StartX.
        /// </summary>
        public double EndX
        {
            get
            {
                return __dstartX + GetElemLenght();
            }
        }

        /// <summary>
        /// The next element in the chain.
        /// </summary>
        public CurveBaseEle Next
        {
            get { return __nextChainLink; }
            set { __nextChainLink = value; }
        }

        /// <summary>
        /// The prior element in the chain.
        /// </summary>
        public CurveBaseEle Prev
        {
            get { return __priorChainLink; }
            set { __priorChainLink = value; }
        }

        /// <summary>
        /// What the element carries (a flight's staircase, a landing); the same object as Tag.
        /// </summary>
        public object Content
        {
            get { return __objTag; }
            set { __objTag = value; }
        }

        /// <summary>
        /// The start distance of this element along the walking line.
        /// </summary>
        internal double dStartX
        {
            get { return __dstartX; }
            set { __dstartX = value; }
        }

        /// <summary>
        /// The x coordinate of the element's start point.
        /// </summary>
        internal double dStartY
        {
            get { return __dOriginPosX; }
            set { __dOriginPosX = value; }
        }

        /// <summary>
        /// The y coordinate of the element's start point.
        /// </summary>
        internal double dZValue
        {
            get { return __dOriginPosY; }
            set { __dOriginPosY = value; }
        }

        /// <summary>
        /// The direction angle at the element's start.
        /// </summary>
        internal double dBeginAng
        {
            get { return __dAngle; }
            set { __dAngle = value; }
        }

        /// <summary>
        /// Allows the user to set and get some variable.
        /// </summary>
        public object Tag
        {
            get
            {
                return __objTag;
            }
            set
            {
                __objTag = value;
            }
        }

        #endregion
    }

    /// <summary>
    /// Collection of CurveBaseElements.
    /// </summary>
    public class CurveBaseEleCollection : System.Collections.CollectionBase
    {
        #region Methods

        public int Add(CurveBaseEle p)
        {
            return List.Add(p);
        }

        /// <summary>
        /// Appends references, not clones. Both collections then hold the same element objects.
        /// </summary>
        public void AddRange(CurveBaseEleCollection pcol)
        {
            foreach (CurveBaseEle e in pcol)
            {
                List.Add(e);
            }
        }

        public int IndexOf(CurveBaseEle p)
        {
            return List.IndexOf(p);
        }
        #endregion

        #region Properties

        public CurveBaseEle this[int i]
        {
            get
            {
                return (CurveBaseEle)List[i];
            }
            set
            {
                List[i] = value;
            }
        }
        #endregion
    }
}
