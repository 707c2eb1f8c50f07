/*
 * Models a straight piece of a stair curve that runs from the plan point (dStartY, dZValue) in
 * direction dBeginAng, starting at curve distance dStartX. It maps curve distances to plan points,
 * projects rail splines into 3D, and intersects itself with lines. Unlike the arc, its radius
 * reports 0 and its tangent angle is the same everywhere. The length is set only by SetElement.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Elements.Stair.StairMath;

namespace ab
{
	internal class LineCurveEle : CurveBaseEle
	{
		protected double mLenght;

		//----------------
		public LineCurveEle()
		{
		}

		//-----------------
		public LineCurveEle(LineCurveEle source)
		{
			CopyValuesFrom(source);
		}

		//-----------------
		public void CopyValuesFrom(LineCurveEle source)
		{
			CopyCurveBaseEleValuesFrom(source);
			mLenght = source.mLenght;
		}

		//-----------------
		public override object Clone()
		{
			return new LineCurveEle(this);
		}

		//---------------
		public override bool SetElement(double x1, double y1, double x2, double y2)
		{
			if (base.SetElement(x1, y1, x2, y2))
			{
				double dx = x2 - x1;
				double dy = y2 - y1;
				// The length is the straight distance between the endpoints; for example, (0,0) to
				// (3,4) gives 5.
				mLenght = Util.Sqrt((dx * dx) + (dy * dy));
				return true;
			}
			return false;
		}

		//-------------------
		public override double GetElemLenght()
		{
			return mLenght;
		}

		//-------------------
		internal override bool IsOnElement(double dist)
		{
			double end = dStartX + mLenght;
			double b2 = dStartX - 0.00000001;
			double b3 = end - 0.00000001;
			if (dist >= b2 && dist < b3)
			{
				return true;
			}
			return false;
		}

		//-------------------------
		public override double GetStepDistance(double dAngle)
		{
			// A straight piece is one step at any angle.
			return mLenght;
		}

		//-----------------------------
		internal override Vector3List CreatePointList(Vector2List baseSpline)
		{
			try
			{
				Vector2 veryStart = new Vector2();
				Vector2 veryEnd = new Vector2();
				if (GetPositionXY(StartX, ref veryStart)
					&& GetPositionXY(EndX, ref veryEnd))
				{
					// Spline x is shifted by -StartX so it counts from the element start. A fixed
					// X rotation and a frame through the start and end plan points then place the
					// point in 3D.
					Matrix34 m = Matrix34.Translation(-StartX, 0.0, 0.0)
						* Matrix34.RotationX(0.0, -1.0)
						* Matrix34.FromTwoPoints(new Vector3(veryStart), new Vector3(veryEnd));
					Vector3List res = new Vector3List();
					foreach (Vector2 pt in baseSpline)
					{
						res.Add(m.MultPoint(pt.x, pt.y, 0.0));
					}
					return res;
				}
				else
				{
					return null;
				}
			}
			catch
			{
				return null;
			}
		}
		//-------------------
		public override bool GetPositionXY(double dDistance, ref Vector2 pt)
		{
			double b = dDistance - dStartX;
			// Extrapolates for distances outside the element and always succeeds.
			pt.x = dStartY + (b * Util.Cos(dBeginAng));
			pt.y = dZValue + (b * Util.Sin(dBeginAng));
			return true;
		}
		//------------------------
		internal override double GetRadius()
		{
			return 0.0;
		}
		//------------------------
		internal override double GetMiddleX()
		{
			return dStartX + (mLenght / 2.0);
		}
		//---------------
		internal override bool ComputeAngle(double absPos, ref double resAlpha)
		{
			resAlpha = dBeginAng;
			return true;
		}
		//--------------------------
		internal override bool Intersect(Vector2 mBase, Vector2 mEinh, ref double d, ref Vector2 intersectPoint, double dFitTolerance)
		{
			// The element as a finite segment of length mLenght from its start.
			Line2 mine = new Line2(dStartY, dZValue, dStartY + (Util.Cos(dBeginAng) * mLenght), dZValue + (Util.Sin(dBeginAng) * mLenght));
			Line2 baseTmp = new Line2(mBase, mEinh);
			Line2.IntersectLineResult res = mine.IntersectLine(baseTmp, intersectPoint);
			// The hit must fall on this segment within the tolerance; the other line is not
			// bounded.
			if ((res != Line2.IntersectLineResult.NoIntersect)
				&& (UsefulFormulas.IsOnLineSegment(intersectPoint, mine.p1, mine.p2, dFitTolerance)))
			{
				double dx = intersectPoint.x - dStartY;
				double dy = intersectPoint.y - dZValue;
				double dist = Util.Sqrt(dx * dx + dy * dy);
				// Result is the curve distance: the element start plus the straight distance to
				// the hit.
				d = dStartX + dist;
				return true;
			}
			return false;
		}

		//-------------------------
		internal override bool ptlx_ptlyIsOnElement_finite(double ptlx, double ptly, double dFitTolerance, ref double absPos)
		{
			Line2 axis = new Line2(dStartY, dZValue, dStartY + (Util.Cos(dBeginAng) * mLenght), dZValue + (Util.Sin(dBeginAng) * mLenght));
			if (UsefulFormulas.IsOnLine(new Vector2(ptlx, ptly), axis, dFitTolerance))
			{
				double dx = ptlx - dStartY;
				double dy = ptly - dZValue;
				double leg = Util.Sqrt(dx * dx + dy * dy);
				// Unlike the arc version, absPos here already includes dStartX.
				absPos = dStartX + leg;
				return true;
			}
			return false;
		}
	}
}
