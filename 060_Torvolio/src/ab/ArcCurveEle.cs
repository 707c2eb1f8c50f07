/*
 * Models a circular arc piece of a stair curve: it maps a distance along the curve to a plan
 * point, a tangent angle, and back again, and it intersects the arc with straight lines. The arc
 * begins at the plan point (dStartY, dZValue) heading in direction dBeginAng, and dStartX is the
 * curve distance where it starts. SetElement must run before SetRadiusAndAngle, because the centre
 * is placed from the begin angle. The centre is then used by the point test, and Intersect relies
 * on that test to turn hit points into curve distances. A positive mdRadius turns clockwise and a
 * negative one turns counterclockwise.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Elements.Stair.StairMath;

namespace ab
{
	internal class ArcCurveEle : CurveBaseEle
	{
		public Vector2 mCenter = new Vector2();
		/// <summary>
		/// Arc length, kept as |mdRadius| times mdAngle by SetRadiusAndAngle.
		/// </summary>
		public double mLenght;
		/// <summary>
		/// Signed radius: its sign picks the turning side, and its magnitude is the true radius.
		/// </summary>
		public double mdRadius;
		/// <summary>
		/// Swept angle in radians, not negative for inputs between 0 and 2π.
		/// </summary>
		public double mdAngle;

		public ArcCurveEle()
		{
		}

		public ArcCurveEle(ArcCurveEle source)
		{
			CopyValuesFrom(source);
		}

		//-------------------------
		public void CopyValuesFrom(ArcCurveEle source)
		{
			CopyCurveBaseEleValuesFrom(source);
			mLenght = source.mLenght;
			mdRadius = source.mdRadius;
			mdAngle = source.mdAngle;
			mCenter = source.mCenter.Clone() as Vector2;
		}

		public double dCx
		{
			get { return mCenter.x; }
			set { mCenter.x = value; }
		}
		public double dCy
		{
			get { return mCenter.y; }
			set { mCenter.y = value; }
		}
		public Vector2 Center
		{
			get { return mCenter; }
			set { mCenter = value; }
		}
		

		//-------------------------
		public override object Clone()
		{
			return new ArcCurveEle(this);
		}

		//-------------------
		public override double GetElemLenght()
		{
			return mLenght;
		}

		//-------------------
		internal override bool IsOnElement(double dist)
		{
			// Half-open range, so a distance exactly at the end belongs to the next element.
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
			// The step angle is in degrees, and a near-zero step falls back to 10 degrees to avoid
			// dividing by zero.
			if (Util.Abs(dAngle) < 0.0017)
			{
				dAngle = 10.0;
			}
			// Counts whole steps plus one, so the spacing stays at or below the step angle. A
			// quarter arc with 10 degrees gives 9 + 1 = 10 steps of length/10.
			int nStep = ((int)(mdAngle / (dAngle * Math.PI / 180.0))) + 1;
			return mLenght / (double)nStep;
		}

		//-----------------------------
		internal override Vector3List CreatePointList(Vector2List baseSpline)
		{
			try
			{
				Vector3List res = new Vector3List();
				foreach (Vector2 pt in baseSpline)
				{
					// Each spline point's x is a curve distance and its y becomes the height;
					// points whose position fails are skipped.
					double zz = pt.y;
					Vector2 cur = new Vector2();
					if (GetPositionXY(pt.x, ref cur))
					{
						res.Add(new Vector3(cur.x, cur.y, zz));
					}
				}
				return res;
			}
			catch
			{
				return null;
			}
		}

		//-------------------
		public override bool GetPositionXY(double dDistance, ref Vector2 pt)
		{
			try
			{
				// h1 runs forward along the start tangent and h0 runs sideways, signed by the
				// radius. The local frame is then turned by dBeginAng - π/2, so that forward
				// matches the begin direction.
				double b = dDistance - dStartX;
				double absRad = Util.Abs(mdRadius);
				double alpha = b / absRad;
				// Worked example: R = 2, a distance of π and dBeginAng 0 give h0 = 2 and h1 = 2,
				// which land at start + (2, -2), a clockwise quarter turn.
				double h0 = mdRadius - mdRadius * Util.Cos(alpha);
				double h1 = absRad * Util.Sin(alpha);
				alpha = dBeginAng - (Math.PI / 2.0);
				double sina = Util.Sin(alpha);
				double cosa = Util.Cos(alpha);
				double lx = h0 * cosa - h1 * sina;
				double ly = h0 * sina + h1 * cosa;
				pt.x = dStartY + lx;
				pt.y = dZValue + ly;
				return true;
			}
			catch
			{
				return false;
			}
		}

		//-------------------
		public override Vector2List CreateRailSplineParts(Vector2List baseSpline)
		{
			// Replaces the clipped arc with 6 evenly spaced points on the straight chord between
			// its first and last points. An empty clip result throws.
			Vector2List tmp;
			tmp = ClippSpline(baseSpline);
			Vector2 start = tmp[0];
			Vector2 end = tmp[tmp.Count - 1];
			int nUeber = 5;
			Vector2List res = new Vector2List();
			Vector2 vstep = (end - start) / (double)nUeber;
			new Line2(start, end);
			for (int n = 0; n <= nUeber; n++)
			{
				res.Add(start + (vstep * (double)n));
			}
			return res;
		}
		//-------------------
		public override bool SetElement(double x1, double y1, double x2, double y2)
		{
			// The endpoints are passed to the base in reverse order, and the begin angle is then
			// turned by π to point from the first point again.
			if (base.SetElement(x2, y2, x1, y1))
			{
				double pi2 = 2.0 * Math.PI;
				// The angle is wrapped back below 2π, and a value of 2π snaps to 0. For example,
				// 3π/2 becomes 5π/2 and then π/2.
				dBeginAng += Math.PI;
				if ((dBeginAng - 0.00000001) > pi2)
				{
					dBeginAng -= pi2;
				}
				if (Util.Abs(dBeginAng - pi2) < 0.00000001)
				{
					dBeginAng = 0.0;
				}
				return true;
			}
			return false;
		}

		//-------------------
		internal override void SetRadiusAndAngle(double radius, double angle)
		{
			// An input of π means no sweep. An angle below π gives a clockwise arc sweeping π -
			// angle, and one above π gives a counterclockwise arc sweeping angle - π. For example,
			// π/2 and 3π/2 both sweep π/2.
			if (angle > Math.PI)
			{
				mdRadius = -radius;
				mdAngle = angle - Math.PI;
			}
			else
			{
				mdRadius = radius;
				mdAngle = Math.PI - angle;
			}
			mLenght = Util.Abs(mdRadius) * mdAngle;
			double alpha = dBeginAng - (Math.PI / 2.0);
			// The centre lies one signed radius along the right-hand normal of the begin
			// direction, so it depends on dBeginAng being set.
			dCx = dStartY + mdRadius * Util.Cos(alpha);
			dCy = dZValue + mdRadius * Util.Sin(alpha);
		}

		//-------------------
		public bool IsPointOnElement(double x, double y, double tolOnTheEnd)
		{
			double absPos = 0.0;
			return ptlx_ptlyIsOnElement_finite(x, y, tolOnTheEnd, ref absPos);
		}

		//------------------
		private static int GetSign(double val)
		{
			if (val < 0.0)
			{
				return -1;
			}
			if (val > 0.0)
			{
				return 1;
			}
			return 0;
		}

		//-------------------
		internal override bool ptlx_ptlyIsOnElement_finite(double ptlx, double ptly, double dFitTolerance, ref double absPos)
		{
			double rad2deg = 180.0 / Math.PI;
			double deg2rad = Math.PI / 180.0;
			// Matches to the start or end point return 0 or mLenght, which are distances from the
			// arc start, not curve distances. Intersect adds dStartX afterwards.
			double dx = ptlx - dStartY;
			double dy = ptly - dZValue;
			if (Util.Sqrt((dx * dx) + (dy * dy)) < 0.00000001)
			{
				absPos = 0.0;
				return true;
			}
			Vector2 end = new Vector2(0.0, 0.0);
			double endTmpX = dStartX + mLenght;
			GetPositionXY(endTmpX, ref end);
			dx = ptlx - end.x;
			dy = ptly - end.y;
			if (Util.Sqrt((dx * dx) + (dy * dy)) < 0.00000001)
			{
				absPos = mLenght;
				return true;
			}
			dx = ptlx - dCx;
			dy = ptly - dCy;
			double dist = Util.Sqrt((dx * dx) + (dy * dy));
			// The point must lie on the circle within a fixed tolerance of 1e-8.
			if (Util.Abs(dist - Util.Abs(mdRadius)) > 0.00000001)
			{
				return false;
			}
			// Angles are in degrees from Atan2, in the range -180 to 180. b belongs to the point
			// and a to the start.
			double b = Util.Atan2(dy, dx) * rad2deg;
			dx = dStartY - dCx;
			dy = dZValue - dCy;
			double a = Util.Atan2(dy, dx) * rad2deg;
			double arclen = mdAngle * rad2deg;
			double phi;
			// One 360-degree correction handles crossing the ±180 seam. For example, clockwise
			// from a = -10 to b = 170 becomes b = -190, giving phi = 180.
			if (mdRadius > 0.00000001)
			{
				if ((GetSign(a) < 0) && (GetSign(b) > 0))
				{
					b -= 360.0;
				}
				phi = a - b;
			}
			else
			{
				if ((GetSign(a) > 0) && (GetSign(b) < 0))
				{
					b += 360.0;
				}
				phi = b - a;
			}
			if (phi < -0.00000001)
			{
				return false;
			}
			// The arc length from the start is the radius times phi in radians. For example,
			// centre (0,-2), start (0,0) and point (2,-2) give phi 90 and absPos π.
			absPos = (dist * phi) * deg2rad;
			return phi < (arclen + 0.00000001);
		}
		//------------------------
		internal override double GetRadius()
		{
			return mdRadius;
		}
		//------------------------
		internal override double GetMiddleX()
		{
			return dStartX + (mLenght / 2.0);
		}
		//---------------
		internal override bool ComputeAngle(double absPos, ref double resAlpha)
		{
			if (Math.Abs(mdRadius) < 0.00000001)
			{
				return false;
			}
			// Dividing by the signed radius makes the tangent angle decrease on clockwise arcs and
			// increase on counterclockwise ones. One 2π wrap keeps it from going negative.
			double relPos = (absPos - dStartX) / mdRadius;
			resAlpha = dBeginAng - relPos;
			if (resAlpha < -0.00000001)
			{
				resAlpha += 2.0 * Math.PI;
			}
			return true;
		}
		//--------------------------
		internal override bool Intersect(Vector2 mBase, Vector2 mEinh, ref double resAbsDistance, ref Vector2 intersectPoint, double dFitTolerance)
		{
			Vector2 center = mCenter.Clone() as Vector2;
			Line2 axis = new Line2(mBase, mEinh);
			double radius = Util.Abs(mdRadius);
			// A line farther from the centre than the radius cannot hit the circle.
			double leg = axis.GetDistanceTo(center);
			if (leg > (radius + 0.00000001))
			{
				return false;
			}
			double dx2 = mEinh.x - mBase.x;
			double dy2 = mEinh.y - mBase.y;
			double len = Util.Sqrt((dx2 * dx2) + (dy2 * dy2));
			if (len < 0.00000001)
			{
				return false;
			}
			double sinphi = dx2 / len;
			double cosphi = dy2 / len;
			double sphi = -cosphi;
			double cphi = sinphi;
			// A diameter perpendicular to the line; kfsspl becomes the foot of the centre's
			// perpendicular on the line.
			Line2 hspline = new Line2(new Vector2(center.x - (cosphi * radius), center.y + (sinphi * radius)),
				new Vector2(center.x + (cosphi * radius), center.y - (sinphi * radius)));
			Vector2 kfsspl = new Vector2();
			if (axis.IntersectLine(hspline, kfsspl) == Line2.IntersectLineResult.NoIntersect)
			{
				return false;
			}
			if (!UsefulFormulas.IsOnLine(kfsspl, hspline, dFitTolerance))
			{
				return false;
			}
			// In the local frame around the centre, both candidate hits share kfsspl's x. They
			// take y = ±sqrt(r² - x²); for example, r = 2 and x = 1.2 give ±1.6.
			Matrix34 t1 = Matrix34.Translation(-center.x, -center.y, 0.0) * Matrix34.RotationZ(sphi, cphi);
			Matrix34 m1 = Matrix34.Invert(t1);
			hspline = new Line2(t1.MultPointUV(hspline.p1.x, hspline.p1.y, 0.0),
				t1.MultPointUV(hspline.p2.x, hspline.p2.y, 0.0));
			kfsspl = t1.MultPointUV(kfsspl.x, kfsspl.y, 0.0);
			Vector2 kos1 = new Vector2();
			Vector2 kos2 = new Vector2();
			// A foot at a diameter end within tolerance is a tangent touch, so both candidates
			// become that single point.
			if (kfsspl.GetDistanceTo(hspline.p1) < (dFitTolerance + 0.00000001))
			{
				kos1.x = kos2.x = hspline.p1.x;
				kos1.y = kos2.y = hspline.p1.y;
			}
			else if (kfsspl.GetDistanceTo(hspline.p2) < (dFitTolerance + 0.00000001))
			{
				kos1.x = kos2.x = hspline.p2.x;
				kos1.y = kos2.y = hspline.p2.y;
			}
			else
			{
				double sqr = (radius * radius) - (kfsspl.x * kfsspl.x);
				if (sqr < 0.0)
				{
					return false;
				}
				kos1.x = kos2.x = kfsspl.x;
				kos1.y = Util.Sqrt(sqr);
				kos2.y = -Util.Sqrt(sqr);
			}
			kos1 = m1.MultPointUV(kos1.x, kos1.y, 0.0);
			kos2 = m1.MultPointUV(kos2.x, kos2.y, 0.0);
			double pos1 = 0.0;
			double pos2 = 0.0;
			double dummy = 0.0;
			bool ok1 = ptlx_ptlyIsOnElement_finite(kos1.x, kos1.y, dFitTolerance, ref pos2);
			bool ok2 = ptlx_ptlyIsOnElement_finite(kos2.x, kos2.y, dFitTolerance, ref dummy);
			// When both candidates lie on the arc, the one nearer to mBase wins.
			if ((ok1 && ok2))
			{
				double d1 = mBase.GetDistanceTo(kos1);
				double d2 = mBase.GetDistanceTo(kos2);
				if (d1 < d2)
				{
					intersectPoint.x = kos1.x;
					intersectPoint.y = kos1.y;
					pos1 = pos2;
				}
				else
				{
					intersectPoint.x = kos2.x;
					intersectPoint.y = kos2.y;
					pos1 = dummy;
				}
			}
			else if (ok1)
			{
				intersectPoint.x = kos1.x;
				intersectPoint.y = kos1.y;
				pos1 = pos2;
			}
			else if (ok2)
			{
				intersectPoint.x = kos2.x;
				intersectPoint.y = kos2.y;
				pos1 = dummy;
			}
			else
			{
				return false;
			}
			// Turns the arc-relative position into a curve distance.
			resAbsDistance = dStartX + pos1;
			return true;
		}
	}
}
