using System;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
	public class StairCurve
	{
		private double mLength;
		private double mPosition;
		private double mDistance;
		private double mWidth;
		private double mStepSize;
		private CurveBaseEleCollection mElements;
		private StepPointCollection mStepPoints;
		private int mStepCoordCount;
		private CyMath.Vector2[] mStepCoords;


		internal const double Epsilon6 = 0.000001;
		internal const double Epsilon12 = 0.000000000001;
		internal const double Epsilon4 = 0.0001;

		internal StairCurve()
		{
		}

		internal StairCurve(StairMath.StairCurve b)
		{
			CopyFrom(b);
		}

		/// <summary>
		/// get the knotcoordinates
		/// </summary>
		public StepPointCollection Stairs
		{
			get { return mStepPoints; }
		}

		/// <summary>
		/// get the curve elements
		/// </summary>
		public CurveBaseEleCollection Elements
		{
			get { return mElements; }
		}
		/// <summary>
		/// get the number of steps
		/// </summary>
		public int CntSteps
		{
			get
			{
				if (mStepPoints == null)
					return 0;

				return mStepPoints.Count - 1;
			}
		}

		/// <summary>
		/// get the distance of the curve
		/// </summary>
		public double Lenght
		{
			get
			{
				return mLength;
			}
		}
		/// <summary>
		/// get or set the distance
		/// </summary>
		public double Distance
		{
			get
			{
				return mDistance;
			}
			set
			{
				mDistance = value;
			}
		}
		/// <summary>
		/// set the width of the stairs
		/// </summary>
		public double Width
		{
			set
			{
				mWidth = value;
			}
		}



		/// <summary>
		/// create spline from given points
		/// </summary> 
		/// <param name="wps">working points as polyline</param> 
		/// <returns>spline points</returns>
		internal static CyMath.Collections.Vector2List CreateSpline(CyMath.Collections.Vector2List wps)
		{
			CyMath.Vector2 v1 = wps[1] - wps[0];
			v1.Normalize();

			int i = wps.Count - 1;
			CyMath.Vector2 v2 = wps[i] - wps[i - 1];
			v2.Normalize();

			// Passes the unit start and end tangents of the working polyline plus 40 to the spline
			// routine; needs at least two points, and the start and end pairs must not coincide or
			// the tangents cannot be normalised.
			return Torvolio.CyRoof.CySplineInterPara3.Create(v1, v2, 40, wps);
		}


		/// <summary>
		/// compute concurrence of two lines
		/// </summary>
		/// <param name="line1">first line</param>
		/// <param name="line2">second line</param>
		/// <param name="tolerance">tolerance</param>
		/// <returns></returns>
		internal static CyMath.Vector2 GetIntersection(CyMath.Geo2D.Line2 line1, CyMath.Geo2D.Line2 line2, double tolerance)
		{
			try
			{
				CyMath.Vector2 retValue = new CyMath.Vector2();
				if (line1.IntersectLine(line2, tolerance, retValue) == CyMath.Geo2D.Line2.IntersectLineResult.None)
					return null;
				return retValue;
			}
			catch (Exception exp)
			{
				Torvolio.PrilaZo.Logging.Log(null, exp);
				return null;
			}
		}
		/// <summary>
		/// compute concurrence of given line with polyline
		/// </summary>
		/// <param name="points">polyline coordinates</param>
		/// <param name="line">line</param>
		/// <param name="tolerance">tolerance</param>
		/// <returns></returns>
		internal static CyMath.Vector2 GetIntersection(CyMath.Collections.Vector2List points, CyMath.Geo2D.Line2 line, double tolerance)
		{
			// Returns the intersection with the first polyline segment whose start lies strictly
			// left of line.p1.x, not the nearest one; null when no segment qualifies or the lines
			// do not meet.
			foreach (CyMath.Vector2 info in points)
			{
				if (line.p1.x <= info.x)
					continue;
				// IndexOf finds the first equal point, so a repeated point in the list makes the
				// chosen segment start at its earlier occurrence.
				int index = points.IndexOf(info);
				if (index + 1 >= points.Count || !(points[index + 1] != null))
					continue;
				return GetIntersection(new CyMath.Geo2D.Line2(points[index], points[index + 1]), line, tolerance);
			}
			return null;
		}
		/// <summary>
		/// create spline from siefendetails
		/// </summary> 
		/// <param name="parallelDistance">parallelDistance from given top coordinates</param>
		/// <param name="top">translate to top coordinates</param>
		/// <returns>spline points</returns>
		public CyMath.Collections.Vector2List CreateSpline(
			double parallelDistance, bool top)
		{
			double dMLs = 0.000001;
			double dAmb = 0.000000000001;

			StepPointCollection rSp = mStepPoints;

			// Profile lines are built relative to the first step height so the spline works near
			// zero; with top set, the first and last points and every joint are shifted back up by
			// dTopZ.
			double dTopZ = rSp[0].mKoord.z;

			CyMath.Collections.Line2List lines = new CyMath.Collections.Line2List();
			for (int i = 0; i < rSp.Count - 1; i++)
			{
				StepPoint rSp2 = rSp[i];

				// The start of each tread line is shifted down by dTopZ but its end is not, so
				// only the first step's line has the rise of a single step.
				CyMath.Geo2D.Line2 line = new CyMath.Geo2D.Line2(
					new CyMath.Vector2(
						rSp2.mDistance,
						rSp2.mKoord.z - dTopZ),
					new CyMath.Vector2(
						rSp2.mDistance + rSp2.mGoing,
						rSp2.mKoord.z));
				if (parallelDistance != 0.0)
					line.CreateParallel(parallelDistance, line);
				lines.Add(line);
			}

			CyMath.Collections.Vector2List wps = new CyMath.Collections.Vector2List();
			if (top)
				lines[0].p1.Translate(0, dTopZ);
			wps.Add(lines[0].p1);

			for (int i = 0; i <= lines.Count - 1; i++)
			{
				if (i == lines.Count - 1)
				{
					if (top)
						lines[i].p2.Translate(0, dTopZ);
					wps.Add(lines[i].p2);
				}
				else
				{
					CyMath.Vector2 pt2 =
						GetIntersection(lines[i], lines[i + 1], dAmb);
					// When neighbouring tread lines are parallel no corner exists, so the end of
					// the current line is used instead.
					if (pt2 != null)
					{
						if (top)
							pt2.Translate(0, dTopZ);
						wps.Add(pt2);
					}
					else
					{
						if (top)
							lines[i].p2.Translate(0, dTopZ);
						wps.Add(lines[i].p2);
					}
				}
			}

			// Fewer than three points cannot define a spline and are returned as they are.
			if (wps.Count < 3)
				return wps;

			// create spline
			CyMath.Collections.Vector2List spts = CreateSpline(wps);
			spts = ab.UsefulFormulas.PolyCleanUp(2, spts, dMLs, dMLs);
			return spts;
		}

		//
		// assign all elements their successor and predecessor
		//
		internal void LinkElements()
		{
			// Only the first and last elements keep a null neighbour; every link is reset first so
			// a shortened list leaves no stale references.
			int i = mElements.Count - 1;

			for (int j = 0; j < mElements.Count; j++)
			{
				CurveBaseEle rElement = mElements[j];

				rElement.Next = null;
				rElement.Prev = null;
				if (j < i)
					rElement.Next = mElements[j + 1];
				if (j > 0)
					rElement.Prev = mElements[j - 1];
			}
		}
		/// <summary>
		/// Lays the elements end to end again: each starts where the one before ends, and the
		/// curve length becomes the sum of their lengths.
		/// </summary>
		internal void ComputePosition()
		{
			mLength = 0;
			foreach (CurveBaseEle element in mElements)
			{
				element.SetStartX(mLength);
				mLength = mLength + element.GetElemLenght();
			}
		}
		//
		// copy a source curve to this instance
		//
		internal void CopyFrom(StairMath.StairCurve b)
		{
			// copy by value
			mPosition = b.mPosition;
			mLength = b.mLength;
			mDistance = b.mDistance;
			mWidth = b.mWidth;
			mStepSize = b.mStepSize;

			// curve elements
			mElements = null;
			if (b.mElements != null)
				if (b.mElements.Count > 0)
				{
					mElements = new CurveBaseEleCollection();
					for (int i = 0; i < b.mElements.Count; i++)
						mElements.Add((CurveBaseEle)b.mElements[i].Clone());
				}

			// kontrolpoints 
			mStepPoints = null;
			if (b.mStepPoints != null)
				if (b.mStepPoints.Count > 0)
				{
					mStepPoints = new StepPointCollection();
					for (int i = 0; i < b.mStepPoints.Count; i++)
						mStepPoints.Add((StepPoint)b.mStepPoints[i].Clone());
				}

			// liste steps
			mStepCoords = null;
			mStepCoordCount = b.mStepCoordCount;
			if (b.mStepCoords != null)
				if (b.mStepCoords.Length > 0)
				{
					mStepCoords = new CyMath.Vector2[b.mStepCoords.Length];
					for (int i = 0; i < b.mStepCoords.Length; i++)
						mStepCoords[i] = (CyMath.Vector2)b.mStepCoords[i].Clone();
				}

		}
		//
		// prepare curve, for reading
		//
		internal bool PrepareRead(int nElemAnz)
		{
			if (nElemAnz < 1)
				return false;

			mElements = new CurveBaseEleCollection();
			mStepPoints = new StepPointCollection();

			return true;
		}


		/// <summary>get XY  polyline of stairs (for measurement export)</summary>
		/// <returns>the polyline</returns>
		public CyMath.Geo2D.Poly2 GetPointsXY()
		{
			CyMath.Geo2D.Poly2 poly = new CyMath.Geo2D.Poly2();

			CyMath.Vector2 p2 = new CyMath.Vector2();
			// Rewinds the shared cursor, so this must not run while another NextPosition iteration
			// is in progress.
			mPosition = 0; // reset position
			while (NextPosition(ref p2))
				poly.Points.Add(new CyMath.Vector2(p2));
			return poly;
		}
		/// <summary>
		/// get the element index at the given position on curve
		/// </summary> 
		public int GetEleBeiPos(double dDistance)
		{
			try
			{
				// sanity check
				if (mElements == null)
					return -1;

				for (int i = 0; i < mElements.Count; i++)
					if (mElements[i].IsOnElement(dDistance))
						return i;

				// special case - end position 
				if (CyMath.Util.Abs(dDistance - mLength) < 1e-8)
					return mElements.Count - 1;


				return -1;
			}
			catch 
			{
				return -1;
			}
		}
		internal int GetPositionAt(double dDistance, ref CyMath.Vector2 rPt)
		{
			int num = GetEleBeiPos(dDistance);
			if (num < 0)
				return -1;

			if (!mElements[num].GetPositionXY(dDistance, ref rPt))
				return -1;
			return num;
		}

		//
		// get angle (in rads) of curve element tangents at a given position
		//
		internal int GetAngleAt(double dDistance, ref double dAngle)
		{
			int num = GetEleBeiPos(dDistance);
			if (num < 0)
				return -1;

			if (!mElements[num].ComputeAngle(dDistance, ref dAngle))
				return -1;
			return num;
		}

		//
		// iterative method to get the next XY - position on our curve
		//
		internal bool NextPosition(ref CyMath.Vector2 rPt)
		{
			// When the cursor passes the end the last point is still written to rPt, but false is
			// returned and the cursor is reset for the next pass.
			if (mPosition > mLength + 1e-8)
			{
				GetPositionAt(mLength, ref rPt);
				mPosition = 0;
				return false;
			}

			int index = GetPositionAt(mPosition, ref rPt);
			if (index < 0)
			{
				mPosition = 0;
				return false;
			}
			// The step size depends on the element the cursor is in, so steps on arcs and lines
			// can differ.
			mPosition = mPosition + mElements[index].GetStepDistance(mStepSize);
			return true;
		}

		//
		// get position of an element 
		//
		internal bool GetElementStart(int nEleIndex, ref double dX)
		{
			try
			{
				dX = mElements[nEleIndex].StartX;
				return true;
			}
			catch
			{
				return false;
			}
		}

		//
		// iterative method to get POS with tread depth
		//
		internal bool NextPosition(int nMeth, double dLs, double dLe, ref CyMath.Vector2 rPt)
		{
			if (dLs > mLength + 1e-8)
			{
				// sanity check
				mPosition = 0;
				return false;
			}

			// Both limits may exceed the curve length by at most 1e-8; anything further resets the
			// cursor and stops.
			double dE = mLength + 1e-8;
			if (dLe > dE)
			{
				mPosition = 0;
				return false;
			}

			// when at end of curve, reset to beginning
			if (mPosition > mLength + 1e-8)
			{
				mPosition = 0;
				return false;
			}

			rPt = new CyMath.Vector2();

			// Method 0 is the initial call: the cursor is set to the first step boundary of the
			// element holding dLs that lies strictly past dLs.
			if (nMeth == 0)
			{
				// init 
				int index1 = GetPositionAt(dLs, ref rPt);
				if (index1 < 0)
					return false;
				GetElementStart(index1, ref mPosition);
				mPosition = mPosition + mElements[index1].GetStepDistance(mStepSize);
				double dT = dLs + 1e-8;
				if (mPosition < dT)
					while (mPosition < dLs + 1e-8)
						mPosition = mPosition + mElements[index1].GetStepDistance(mStepSize);

				return true;
			}

			// limit control to last tread end
			if (mPosition > dLe - 1e-8)
			{
				if (GetPositionAt(dLe, ref rPt) < 0)
					return false;

				// finished, reset
				mPosition = mLength + 9999999.0;
				return true;
			}

			int index2 = GetPositionAt(mPosition, ref rPt);
			if (index2 < 0)
			{
				mPosition = 0;
				return false;
			}

			mPosition = mPosition + mElements[index2].GetStepDistance(mStepSize);
			return true;
		}

		//
		// compute angle between two 2d-elements
		// in Rads
		// counter-clockwise	 0 ... pi
		// then					-pi ... 0 
		// no angle				500
		//
		internal double GetAngle(Line2Dl s1, Line2Dl s2)
		{
			double dPI = 2.0 * Math.PI;

			// first angle

			double v = s1.x2 - s1.x1;
			double u = s1.y2 - s1.y1;
			if ((Math.Abs(v) < 0.00000001) && (Math.Abs(u) < 0.00000001))
				return 500;
			double p1 = CyMath.Util.Atan2(u, v);

			// second angle
			v = s2.x1 - s2.x2;
			u = s2.y1 - s2.y2;
			if ((Math.Abs(v) < 0.00000001) && (Math.Abs(u) < 0.00000001))
				return 500;

			double p2 = CyMath.Util.Atan2(u, v);
			double ret = p2 - p1;

			// Keeps the result in (0, 2pi]; a difference of exactly zero is raised to 2pi.
			if (ret > dPI)
				ret = ret - dPI;
			if (ret < 0.00000001)
				ret = ret + dPI;

			return ret;
		}

		//
		// compute bow radius from given angle
		// do it counter-clockwise,
		// ie - get radius left hand side from ankle vector
		//
		internal double GetRadius(double d)
		{
			// default radius, no radius
			double dR = 0;

			// no radius when angle goes straight
			if (CyMath.Util.Abs(d - Math.PI) < 0.00000001)
				return 0;

			// no radius when angle goes straight
			if (d > 499)
				return 0;

            // distance negative, drive to the right
            if (d > Math.PI)
				dR = mWidth - mDistance;
			else
				dR = mDistance;

			// A negative width mirrors the stair; the radius then becomes the width minus the
			// distance, both as absolute values.
			if (mWidth < -0.00000001)
				dR = CyMath.Util.Abs(mWidth) - CyMath.Util.Abs(dR);

			return dR;

		}


		internal double GetRadius(double dDistance, double dAngle)
		{
			// default radius
			double dRad = 0;

			// no radius when angle goes straight
			if ((Math.Abs(dAngle - Math.PI)) < Math.Pow(10.0, -8.0))
				return 0;

			// no radius when angle goes straight
			if (dAngle > 499)
				return 0;
			// distance negative, drive to the right
			if (dAngle > Math.PI)
				dRad = +dDistance;
			else
				dRad = +dDistance;

			return dRad;
		}


		//
		// modify element act on radius
		// add halfs of  radii and return modified element
		//
		internal bool TrimStart(double dRad, double dAngle, ref Line2Dl s)
		{
			// compute size of spare space
			if (Math.Abs(dRad) < 0.00000001)
				return false;

			if (dAngle > 499)
				return false;

			if (Math.Abs(dAngle - Math.PI) < 0.00000001)
				return false;

			if (!s.mActive)
				return false;

			// A reflex angle is folded to its mirror, so left and right turns of the same size
			// give the same trim length.
			double da = dAngle;

			double dx;
			if (da > Math.PI)
			{
				da = 2 * Math.PI - da;
				dx = Math.PI - da;
			}
			else
				dx = Math.PI - da;

			// Tangent length of a fillet of radius r at a corner with deflection dx: with r = 100
			// and a right-angle corner, dx = pi/2 and the start moves by 100.
			double dLength = Math.Abs(dRad) * Math.Tan(dx / 2.0);
			double ax = s.x2 - s.x1;
			double ay = s.y2 - s.y1;
			double dR = Math.Sqrt(ax * ax + ay * ay);
			if (dR < 0.00000001)
				return false;

			// normieren
			ax = ax / dR;
			ay = ay / dR;

			// move startpoint
			s.x1 = s.x1 + dLength * ax;
			s.y1 = s.y1 + dLength * ay;

			// if completely removed
			if (dR < (dLength - 0.00000001))
			{
				// inactivate element
				s.mActive = false;
				s.x2 = s.x2 + dLength * ax;
				s.y2 = s.y2 + dLength * ay;
			}

			return true;
		}

		//
		// modify element act on radius
		// add halfs of  radii and return modified element
		//
		internal bool TrimEnd(double dRad, double dAngle, ref Line2Dl s)
		{
			// sanity checks
			if (Math.Abs(dRad) < 0.00000001)
				return false;

			if (dAngle > 499)
				return false;

			if (Math.Abs(dAngle - Math.PI) < 0.00000001)
				return false;

			if (!s.mActive)
				return false;

			double d = dAngle;

			double d1;
			if (d > Math.PI)
			{
				d = 2 * Math.PI - d;
				d1 = Math.PI - d;
			}
			else
				d1 = Math.PI - d;

			// compute size of spare space
			double dLength = Math.Abs(dRad) * Math.Tan(d1 / 2.0);

			// Direction points from end to start, so the positive trim moves the end back towards
			// the start.
			double ax = s.x1 - s.x2;
			double ay = s.y1 - s.y2;
			double dR = Math.Sqrt(ax * ax + ay * ay);

			if (dR < 0.00000001)
				return false;

			// normalize
			ax = ax / dR;
			ay = ay / dR;

			// move endpoint
			s.x2 = s.x2 + dLength * ax;
			s.y2 = s.y2 + dLength * ay;

			// if arc longer than element
			if (dLength > (dR - 0.00000001))
			{
				// move element point too
				s.x1 = s.x1 + dLength * ax;
				s.y1 = s.y1 + dLength * ay;
			}
			return true; // finished
		}

		//
		// add a new line
		//
		internal bool AddLine(int nIndex, Line2Dl s)
		{
			try
			{
				if (!s.mActive)
					return false;

				if (nIndex == mElements.Count)
					mElements.Add(new ab.LineCurveEle());
				else
					mElements[nIndex] = new ab.LineCurveEle();

				// set up startpoints
				mElements[nIndex].SetElement(s.x1, s.y1, s.x2, s.y2);
				// Each element stores its start distance along the curve, so elements must be
				// added in walking order for positions to add up.
				mElements[nIndex].SetStartX(mLength);

				mLength = mLength + mElements[nIndex].GetElemLenght();
				return true;
			}
			catch
			{
				return false;
			}
		}

		//
		// add new transition 
		// between line nIndex and this before line nIndex
		//
		internal bool AddTransition(int nIndex, double dx, double dy, Line2Dl s)
		{
			try
			{
				// Both new segments are perpendiculars to the vectors from the segment ends to
				// (dx, dy), pointing opposite ways, so the arc comes out tangent at both ends.
				double ax = dx - s.x1;
				double ay = dy - s.y1;

				double dist = Math.Sqrt(ax * ax + ay * ay);
				if (dist < 0.00000001)
					return false;

				double d = s.GetLenght();
				if (d < 0.00000001)
					return false;

				// check for sane distance
				if (d > dist)
					return false;

				// prepare first bow
				Line2Dl t1 = new Line2Dl();

				t1.x2 = s.x1;
				t1.y2 = s.y1;
				t1.x1 = s.x1 - ay;
				t1.y1 = s.y1 + ax;


				// compute second elem
				ax = dx - s.x2;
				ay = dy - s.y2;

				dist = Math.Sqrt(ax * ax + ay * ay);
				if (dist < 0.00000001)
					return false;

				// prepare second bow
				Line2Dl t3 = new Line2Dl();

				t3.x1 = s.x2;
				t3.y1 = s.y2;
				t3.x2 = s.x2 + ay;
				t3.y2 = s.y2 - ax;

				// fillet both lines
				return Fillet(nIndex, dist, t1, t3);
			}
			catch
			{
				// sanity check
				return false;
			}
		}
		//
		// add new transition between line nIndex
		// and this before line nIndex
		//
		internal bool AddArc(int nIndex, Line2Dl s, double dRad, double dAngle)
		{
			try
			{
				if (nIndex == mElements.Count)
					mElements.Add(new ab.ArcCurveEle());
				else
					mElements[nIndex] = new ab.ArcCurveEle();

				// set up startpoints
				mElements[nIndex].SetElement(s.x1, s.y1, s.x2, s.y2);
				mElements[nIndex].SetRadiusAndAngle(dRad, dAngle);
				mElements[nIndex].SetStartX(mLength);

				// modiify curve length
				mLength = mLength + mElements[nIndex].GetElemLenght();
				return true;
			}
			catch
			{
				// sanity check
				return false;
			}

		}
		//
		// fillet both elements
		// compute both centers
		// method copes with bow boundings 
		//
		internal bool ConnectArcs(ab.ArcCurveEle k1, ab.ArcCurveEle k2, out Line2Dl nCon)
		{
			nCon = new Line2Dl();

			CyMath.Vector2 pM1 = new CyMath.Vector2(k1.Center);
			CyMath.Vector2 pM2 = new CyMath.Vector2(k2.Center);

			CyMath.Vector2 dist = new CyMath.Vector2();
			Line2Dl s1 = new Line2Dl();
			Line2Dl s2 = new Line2Dl();
			Line2Dl s3 = new Line2Dl();
			Line2Dl s4 = new Line2Dl();
			double d1 = CyMath.Util.Abs(k1.mdRadius);
			double d2 = CyMath.Util.Abs(k2.mdRadius);

			// compute direction
			dist.x = pM2.x - pM1.x;
			dist.y = pM2.y - pM1.y;

			double dDist = Math.Sqrt(dist.x * dist.x + dist.y * dist.y);
			if (dDist < 0.00000001)
				return false;

			// normalize P0
			CyMath.Vector2 P0 = new CyMath.Vector2();
			CyMath.Vector2 P1 = new CyMath.Vector2();

			// normalisieren
			P0.x = dist.x / dDist;
			P0.y = dist.y / dDist;

			// P1 ist senkrecht auf P0
			P1.x = -P0.y;
			P1.y = P0.x;

			CyMath.Vector2 T = new CyMath.Vector2();

			double c, s;
			// With a gap between the circles, the crossing tangents are tried first; a tangent
			// counts only if both touch points lie on their arcs.
			if ((d1 + d2) < (dDist - 0.00000001))
			{
				// circles are apart, crossing tangents

				// compute h
				c = (d1 + d2) / dDist;
				s = Math.Sqrt(1 - c * c);

				// upper intersection
				T.x = c * P0.x + s * P1.x;
				T.y = c * P0.y + s * P1.y;

				s4.x1 = pM1.x + d1 * T.x;
				s4.y1 = pM1.y + d1 * T.y;
				s4.x2 = pM2.x - d2 * T.x;
				s4.y2 = pM2.y - d2 * T.y;

				// check, if neither are not out of bounding
				if (k1.IsPointOnElement(s4.x1, s4.y1, 0.00000001) &&
					k2.IsPointOnElement(s4.x2, s4.y2, 0.00000001))
				{
					nCon = s4;
					return true;
				}

				// lower intersection
				T.x = c * P0.x - s * P1.x;
				T.y = c * P0.y - s * P1.y;

				s1.x1 = pM1.x + d1 * T.x;
				s1.y1 = pM1.y + d1 * T.y;
				s1.x2 = pM2.x - d2 * T.x;
				s1.y2 = pM2.y - d2 * T.y;

				// check, if neither are not out of bounding
				if (k1.IsPointOnElement(s1.x1, s1.y1, 0.00000001) &&
					k2.IsPointOnElement(s1.x2, s1.y2, 0.00000001))
				{
					nCon = s1;
					return true;
				}
			}
			// The outer tangents need one circle not to contain the other; otherwise no connection
			// exists.
			if (Math.Abs(d1 - d2) + 0.00000001 > dDist)
				return false;

			// outer tangents, compute h
			c = (d1 - d2) / dDist;
			s = Math.Sqrt(1 - c * c);

			// upper intersection
			T.x = c * P0.x + s * P1.x;
			T.y = c * P0.y + s * P1.y;

			s2.x1 = pM1.x + d1 * T.x;
			s2.y1 = pM1.y + d1 * T.y;
			s2.x2 = pM2.x + d2 * T.x;
			s2.y2 = pM2.y + d2 * T.y;

			// check, if neither are not out of bounding
			if (k1.IsPointOnElement(s2.x1, s2.y1, 0.00000001) &&
				k2.IsPointOnElement(s2.x2, s2.y2, 0.00000001))
			{
				nCon = s2;
				return true;
			}

			// lower intersection
			T.x = c * P0.x - s * P1.x;
			T.y = c * P0.y - s * P1.y;

			s3.x1 = pM1.x + d1 * T.x;
			s3.y1 = pM1.y + d1 * T.y;
			s3.x2 = pM2.x + d2 * T.x;
			s3.y2 = pM2.y + d2 * T.y;

			// check, if neither are not out of bounding
			if (k1.IsPointOnElement(s3.x1, s3.y1, 0.00000001) &&
				k2.IsPointOnElement(s3.x2, s3.y2, 0.00000001))
			{
				nCon = s3;
				return true;
			}

			return false;
		}
		//
		// fillet for bows and line
		// compute all possible solutions
		// control odd version
		//
		internal bool FilletStart(double dRad, Line2Dl s1, out CurveBaseEle retValue)
		{
			retValue = new ab.ArcCurveEle();

			if (s1.GetLenght() < 0.00000001)
				return false;

			// get starting angle
			double dx, dy, d;
			s1.GetProjektionen(out dx, out dy);
			// dRad enters as an angle in degrees here; the start segment points backwards from s1
			// rotated by twice dRad.
			d = ab.UsefulFormulas.atan2(dy, dx) * 180.0 / Math.PI - 180.0 + 2 * dRad;

			Line2Dl s2 = new Line2Dl();

			// prepare new polyline
			Line2Dl s3 = new Line2Dl(s1);

			if (s3.GetLenght() < 0.00000001)
				return false;

			s2.x2 = s3.x1;
			s2.y2 = s3.y1;
			s2.x1 = s3.x1 + Math.Cos(d * Math.PI / 180) * Math.Abs(mWidth);
			s2.y1 = s3.y1 + Math.Sin(d * Math.PI / 180) * Math.Abs(mWidth);

			double a = GetAngle(s2, s3);

			double r = GetRadius(a);

			// check for zero radius
			if (Math.Abs(r) < 1e-8)
			{
				r = Math.Abs(mWidth);
				dx = Math.Cos((d + 90) * Math.PI / 180) * r;
				dy = Math.Sin((d + 90) * Math.PI / 180) * r;
				s2.x2 = s2.x1;
				s2.y2 = s2.y1;
				s2.x1 = s2.x2 + dx;
				s2.y1 = s2.y2 + dy;
				a = GetAngle(s2, s3);

				if (TrimEnd(r, a, ref s2))
				{
					retValue.SetElement(s2.x1, s2.y1, s2.x2, s2.y2);
					retValue.SetRadiusAndAngle(r, a);
					return true;
				}
			}
			else
			{
				if (TrimEnd(r, a, ref s2))
				{
					retValue.SetElement(s2.x1, s2.y1, s2.x2, s2.y2);
					retValue.SetRadiusAndAngle(r, a);
					return true;
				}
			}

			return false;
		}
		//
		// fillet for bows and line
		// compute all possible solutions
		// control even version
		//
		internal bool FilletEnd(double dRad, Line2Dl s1, out CurveBaseEle retValue)
		{
			retValue = new ab.ArcCurveEle();

			if (s1.GetLenght() < 0.00000001)
				return false;

			// get starting angle
			double dx, dy, d;
			s1.GetProjektionen(out dx, out dy);
			d = ab.UsefulFormulas.atan2(dy, dx) * 180.0 / Math.PI + 2 * dRad;

			// prepare new polyline
			Line2Dl s3 = new Line2Dl(s1);
			Line2Dl s2 = new Line2Dl();

			s2.x1 = s3.x2;
			s2.y1 = s3.y2;
			s2.x2 = s2.x1 + Math.Cos(d * Math.PI / 180) * Math.Abs(mWidth);
			s2.y2 = s2.y1 + Math.Sin(d * Math.PI / 180) * Math.Abs(mWidth);

			double a = GetAngle(s3, s2);

			double r = GetRadius(a);

			// check for zero radius
			if (Math.Abs(r) < 1e-8)
			{
				r = Math.Abs(mWidth);
				dx = Math.Cos((d + 90) * Math.PI / 180) * r;
				dy = Math.Sin((d + 90) * Math.PI / 180) * r;

				s2.x1 = s2.x2;
				s2.y1 = s2.y2;
				s2.x2 = s2.x1 + dx;
				s2.y2 = s2.y1 + dy;

				s3.x2 = s2.x1;
				s3.y2 = s2.y1;

				a = GetAngle(s3, s2);

				if (TrimEnd(r, a, ref s3))
				{
					retValue.SetElement(s3.x1, s3.y1, s3.x2, s3.y2);
					retValue.SetRadiusAndAngle(r, a);
					return true;
				}
			}
			else
			{
				if (TrimEnd(r, a, ref s3))
				{
					retValue.SetElement(s3.x1, s3.y1, s3.x2, s3.y2);
					retValue.SetRadiusAndAngle(r, a);
					return true;
				}
			}
			return false;
		}

		//
		// compute connection between to bows
		// without radius between
		//
		internal bool ConnectArcsDirect(Line2Dl s1, Line2Dl s2, out CurveBaseEle retValue)
		{
			retValue = new ab.ArcCurveEle();

			// prepare new polyline
			Line2Dl s3 = new Line2Dl(s1);
			Line2Dl s4 = new Line2Dl(s2);

			// control for intersection angle
			double a = GetAngle(s3, s4);

			// compute radius
			double r = GetRadius(a);

			if (TrimEnd(r, a, ref s3))
			{
				retValue.SetElement(s3.x1, s3.y1, s3.x2, s3.y2);
				retValue.SetRadiusAndAngle(r, a);
				return true;
			}

			return false;
		}
		//
		// fillet between two lines
		//
		internal bool Fillet(int nIndex, Line2Dl s1, Line2Dl s2)
		{
			// compute angle
			double dAngl = GetAngle(s1, s2);
			double dRad = GetRadius(dAngl);
			// Zero or negative radius means no arc; nothing is added and the caller keeps the
			// straight joint.
			if (dRad > 0)
			{
				//call radius constructor
				AddArc(nIndex, s1, dRad, dAngl);
				return true;
			}
			return false;
		}

		//
		// fillet between two lines
		//
		internal bool Fillet(int nIndex, double dRad, Line2Dl s1, Line2Dl s2)
		{
			// compute fillet angle
			double dAngle = GetAngle(s1, s2);

			if (dRad > 0.00000001)
			{
				AddArc(nIndex, s1, dRad, dAngle);
				return true;
			}

			return false;
		}


		//
		// compute fillet between line and startbow
		//
		internal bool FilletStart(double dRad, ab.ArcCurveEle k1)
		{
			// remove all objects
			mElements.Clear();

			// control radius
			if (CyMath.Util.Abs(dRad) < Math.Pow(10.0, -8.0))
				return false;

			// prepare new center element
			Line2Dl s = new Line2Dl();

			double dPI = 2.0 * Math.PI;

			if (Math.Abs(k1.mdRadius) < 0.00000001)
				return false;

			// save half lenght elem
			s.p1.CopyValuesFrom(k1.Center);

			// The start element is only the second half of k1; the new element begins at its
			// middle point.
			if (!k1.GetPositionXY(k1.mLenght / 2.0, ref s.p2))
				return false;

			double angle;
			if (k1.mdRadius > (0.00000001))
			{
				// The start tangent angle is the radius direction turned by -90 degrees for a
				// positive radius and +90 for a negative one, then folded into [0, 2pi).
				angle = ab.UsefulFormulas.atan2(s.y2 - s.y1, s.x2 - s.x1) - (0.5 * Math.PI);
				if (Math.Abs(angle) < Math.Pow(10.0, -8.0))
					angle = 0;
				if (angle < (-Math.Pow(10.0, -8.0)))
					angle = angle + dPI;
			}
			else
			{
				angle = ab.UsefulFormulas.atan2(s.y2 - s.y1, s.x2 - s.x1) + (0.5 * Math.PI);
				if (Math.Abs(angle) < Math.Pow(10.0, -8.0))
					angle = 0;
				if (angle > dPI + Math.Pow(10.0, -8.0))
					angle = angle - dPI;
			}

			// copy start - element
			ab.ArcCurveEle t = new ab.ArcCurveEle(k1);

			t.dStartY = s.p2.x;
			t.dZValue = s.p2.y;
			t.mLenght = k1.mLenght / 2.0;
			t.mdAngle = k1.mdAngle / 2.0;
			t.dBeginAng = angle;

			mLength = mLength + k1.mLenght / 2.0;
			mElements.Add(t);
			return true;
		}
		//
		// fillet at end 
		//
		internal bool FilletEnd(int n, double dRad, ab.ArcCurveEle k2)
		{
			try
			{
				// sanity control
				if (CyMath.Util.Abs(dRad) < 0.00000001)
					return false;
				if (CyMath.Util.Abs(k2.mdRadius) < 0.00000001)
					return false;


				// Replaces element n with the first half of k2; n must already exist or the catch
				// returns false.
				mElements[n] = new ab.ArcCurveEle(k2);
				ab.ArcCurveEle t = mElements[n] as ab.ArcCurveEle;
				t.mLenght = k2.mLenght / 2.0;
				t.mdAngle = k2.mdAngle / 2.0;
				t.dStartX = mLength;
				mLength = mLength + k2.mLenght / 2.0;

				// done
				return true;
			}
			catch
			{
				return false;
			}
		}
		//
		//  treats fillet between last
		//  line element and new end
		//
		internal bool FilletLines(Line2Dl dLn, Line2Dl s2)
		{
			if (dLn.GetLenght() < 0.00000001)
				return false;
			if (s2.GetLenght() < 0.00000001)
				return false;

			// mark as active
			dLn.mActive = true;
			s2.mActive = true;

			// get intersection
			CyMath.Vector2 iP = new CyMath.Vector2();
			if (dLn.IntersectLine(s2, iP) == CyMath.Geo2D.Line2.IntersectLineResult.None)
				return false;

			// Both lines are cut back to their intersection before the fillet trims them, so the
			// trim is measured from the true corner.
			dLn.x2 = s2.x1 = iP.x;
			dLn.y2 = s2.y1 = iP.y;

			// compute fillet
			double a = GetAngle(dLn, s2);
			double r = GetRadius(a);


			// set up fillet bow
			if (!TrimEnd(r, a, ref dLn))
				return false;
			if (!TrimStart(r, a, ref s2))
				return false;

			return true;
		}

		//
		// compute fillet between parallel lines
		//
		internal bool FilletLines(double dRad, Line2Dl lastElem, Line2Dl newLastElem)
		{
			if (lastElem.GetLenght() < 0.00000001)
				return false;
			if (newLastElem.GetLenght() < 0.00000001)
				return false;

			// mark as active
			lastElem.mActive = true;
			newLastElem.mActive = true;

			// get intersection
			CyMath.Vector2 iP = new CyMath.Vector2();
			if (lastElem.IntersectLine(newLastElem, iP) == CyMath.Geo2D.Line2.IntersectLineResult.None)
				return false;

			lastElem.x2 = newLastElem.x1 = iP.x;
			lastElem.y2 = newLastElem.y1 = iP.y;

			// compute fillet

			double a = GetAngle(lastElem, newLastElem);
			// Unlike the other overload, the radius is the given dRad, not one taken from the
			// stair width.
			double r = GetRadius(dRad, a);

			// set up fillet bow
			if (!TrimEnd(r, a, ref lastElem))
				return false;
			if (!TrimStart(r, a, ref newLastElem))
				return false;

			return true;
		}


		//
		// CheckKollisions
		//
		internal static bool HasCollisions(Line2DlCollection rElements)
		{
			int nCount = rElements.Count;
			for (int i = 0; i < nCount; i++)
			{
				// check for zero length
				if (rElements[i].GetLenght() < 0.00000001)
					return true;

				for (int j = i + 1; j < nCount; j++)
				{
					if (i != j)
					{
						// check for zero length
						if (rElements[j].GetLenght() < 0.00000001)
							return true;

						// lines intersect
						if (Line2Dl.bCrossStrecke(rElements[i], rElements[j]))
							return true;
					}
				}
			}

			// no kollision
			return false;
		}


		//
		// check that arc element tangents match
		//
		/// <summary>
		/// this method runs a check through all the elements to find out possible arc element tangents that don't match
		/// </summary> 
		/// <returns>true when all tangents at arc elements match</returns>
		public bool AreAllArcElementsTangential()
		{
			CyMath.Vector3 v1 = new CyMath.Vector3();
			CyMath.Vector3 v2 = new CyMath.Vector3();
			for (int i = 0; i < Elements.Count; i++)
			{
				ab.ArcCurveEle j1 = Elements[i] as ab.ArcCurveEle;
				if (j1 != null)
				{
					// get angle in endpoint
					if (i < Elements.Count - 1)
					{
						CurveBaseEle rBbe = Elements[i + 1];

						double dAngle = 0;
						double dAngleNext = 0;

						if (!j1.ComputeAngle(j1.dStartX + j1.GetElemLenght(), ref dAngle))
							return false;
						if (!rBbe.ComputeAngle(rBbe.dStartX, ref dAngleNext))
							return false;

						v1.x = (double)Math.Cos(dAngle);
						v1.y = (double)Math.Sin(dAngle);
						v2.x = (double)Math.Cos(dAngleNext);
						v2.y = (double)Math.Sin(dAngleNext);

						// do crossproduct
						double dDot = v1.x * v2.y - v1.y * v2.x;
						if (Math.Abs(dDot) > 0.0001)
							return false;
					}

					// get angle in startpoint
					if (i > 0)
					{
						CurveBaseEle rBbe = Elements[i - 1];

						double dAngle = 0;
						double dAngleNext = 0;
						if (!j1.ComputeAngle(j1.dStartX, ref dAngle))
							return false;

						if (!rBbe.ComputeAngle(rBbe.dStartX + rBbe.GetElemLenght(), ref dAngleNext))
							return false;

						v1.x = (double)Math.Cos(dAngle);
						v1.y = (double)Math.Sin(dAngle);
						v2.x = (double)Math.Cos(dAngleNext);
						v2.y = (double)Math.Sin(dAngleNext);

						// do crossproduct
						double dDot = v1.x * v2.y - v1.y * v2.x;
						if (Math.Abs(dDot) > 0.0001)
							return false;
					}
				}
			}
			return true;
		}


		//
		// check control
		//
		internal bool IsArc(int i)
		{
			try
			{
				if (i >= mElements.Count)
					return false;

				return (mElements[i] is ab.ArcCurveEle) ? true : false;
			}
			catch 
			{
				return false;
			}
		}

		/// <summary>
		/// True when elements i and j are both arcs turning the same way (their signed radii have
		/// the same sign).
		/// </summary>
		internal bool IsSameDirection(int i, int j)
		{
			if (!IsArc(i) || !IsArc(j))
				return false;
			return ((ab.ArcCurveEle)mElements[i]).mdRadius * ((ab.ArcCurveEle)mElements[j]).mdRadius > 0.0;
		}

		//
		// double check control 
		//
		internal bool IsLine(int ind)
		{
			try
			{
				if (ind >= mElements.Count)
					return false;

				return (mElements[ind] is ab.LineCurveEle) ? true : false;
			}
			catch 
			{
				return false;
			}
		}

		//
		// get length of an element
		//
		internal double GetElementLength(int nIndex)
		{
			try
			{
				return mElements[nIndex].GetElemLenght();
			}
			catch 
			{
				return 0.0;
			}
		}

		//
		// check for tangentialen transition between elements
		//
		internal bool IsTangential(int n1, int n2)
		{
			try
			{
				// pruefe nur an Bogen-Grenzen
				if (!IsArc(n1))
					return true;

				if (!IsArc(n2))
					return true;

				// pruefe ob tangential
				return (CyMath.Util.Abs(mElements[n1].GetRadius() + mElements[n2].GetRadius()) < 0.00000001) ? true : false;
			}

			// failure
			catch 
			{
				return false;
			}
		}

		//
		// add knot points (stairs)
		//
		internal bool CreateStepPoints(
			int nNum, // = number of steps
			double dGoing,
			double dStairHeight)
		{
			// sanity check
			if (nNum < 1)
				return false;

			mStepPoints = new StepPointCollection();
			int i;
			// nNum steps need nNum + 1 points; the last one marks the end with zero going and
			// mIsDiv set.
			for (i = 0; i <= nNum; i++)
			{
				mStepPoints.Add(new StepPoint());
			}

			for (i = 0; i < CntSteps; i++)
			{
				mStepPoints[i].mIsDiv = false;

				mStepPoints[i].mGoing = dGoing;
				mStepPoints[i].mDistance = i * dGoing;
				// Heights start at one rise, so step i sits at (i + 1) times dStairHeight; with a
				// rise of 170, step 0 is at 170.
				mStepPoints[i].Z = (i + 1) * dStairHeight;
				mStepPoints[i].mStepNum = i;
			}

			// last point
			mStepPoints[i].mIsDiv = true;
			mStepPoints[i].mGoing = 0.0;
			mStepPoints[i].mDistance = i * dGoing;
			mStepPoints[i].Z = (i + 1) * dStairHeight;
			mStepPoints[i].mStepNum = i;
			return true;
		}

		//
		// get Z-coordinate
		//
		internal double GetZ(int nIndex)
		{
			try
			{
				return mStepPoints[nIndex].Z;
			}
			catch 
			{
				return 0.0;
			}
		}

		internal double GetGoing(int nIndex)
		{
			try
			{
				return mStepPoints[nIndex].mGoing;
			}
			catch 
			{
				return 0.0;
			}
		}


		//
		// get Z - coordinate of a curve element
		//
		internal double GetElementZ(int at)
		{
			try
			{
				return mElements[at].dZValue;
			}
			catch 
			{
				return 0.0;
			}
		}




		//
		// get 2d-position of leg
		//
		internal void GetLegPosition(
			double dAt,
			double dAngle,
			double dDist,
			ref CyMath.Vector2 rpC,
			ref CyMath.Vector2 rp,
			ref int nEleIndex)
		{
			GetLegPosition(dAt, dAngle, dDist, true, ref rpC, ref rp, ref nEleIndex);
		}

		//
		// get 2d-position of leg of miter
		//
		internal void GetLegPosition(
			double dAt,
			double dAngle,
			double dDist,
			bool yDown,
			ref CyMath.Vector2 rpC,
			ref CyMath.Vector2 rp,
			ref int nEleIndex)
		{
			try
			{
				// calc pos
				nEleIndex = GetPositionAt(dAt, ref rpC);
				if (nEleIndex < 0)
					return;

				// get tangential dirction
				double dAngleC = 0;
				if (!mElements[nEleIndex].ComputeAngle(dAt, ref dAngleC))
				{
					nEleIndex = -1;
					return;
				}

				// translate direction regarding curve direction
				if (yDown && mElements[nEleIndex].GetRadius() > 0.000001)
					dAngleC = dAngleC + dAngle * Math.PI / 180 + Math.PI / 2;
				else
					dAngleC = dAngleC + dAngle * Math.PI / 180 - Math.PI / 2;

				// compute position
				rp.x = rpC.x + dDist * Math.Cos(dAngleC);
				rp.y = rpC.y + dDist * Math.Sin(dAngleC);
			}
			catch 
			{
				// sanity check
				nEleIndex = -1;
			}
		}

		//
		// interface method to find closest element from 2d-postion
		//
		internal int FindElement(CyMath.Vector2 vStart, CyMath.Vector2 vEnd,
			ref double typ,
			ref CyMath.Vector2 adN,
			double dTD)
		{
			try
			{
				//
				//computes the minimum distance between a line segment and a point
				int nP = -1;
				int nS = -1;
				double typ2 = 0;
				double dE = 0;
				double dMS = 1e+99;
				double dES = 0;
				double dM = 0;
				double dMSS = 1e+99;
				CyMath.Vector2 adN2 = new CyMath.Vector2();
				CyMath.Vector2 adN4 = new CyMath.Vector2();
				CyMath.Vector2 adN5 = new CyMath.Vector2();
				CyMath.Vector2 adN6 = new CyMath.Vector2();
				for (int i = 0; i < mElements.Count; i++)
				{
					CurveBaseEle ccb = mElements[i] as CurveBaseEle;
					if (ccb.Intersect(vStart, vEnd, ref typ2, ref adN2, dTD))
					{
						dE = vStart.GetDistanceTo(adN2);
						if (dE < dMS)
						{
							nP = i;
							typ = typ2;
							dMS = dE;
							adN.CopyValuesFrom(adN2);
						}
					}
					else
					{
						ccb.GetPositionXY(ccb.StartX, ref adN5);
						ccb.GetPositionXY(ccb.EndX, ref adN6);
						dES = adN5.GetDistanceTo(vStart);
						if (dES < dMSS)
						{
							nS = i;
							dM = ccb.StartX;
							dMSS = dES;
							adN4.CopyValuesFrom(adN5);

						}
						dES = adN6.GetDistanceTo(vStart);
						if (dES < dMSS)
						{
							nS = i;
							dM = ccb.EndX;
							dMSS = dES;
							adN4.CopyValuesFrom(adN6);
						}
					}

				}
				// A nearer element end overrides the hit only when it is at least two elements
				// away from it; this also writes the public Distance as a side effect.
				if (nS >= 0 && Math.Abs(nP - nS) > 1.99 && dMSS < dMS)
				{
					// correct distance
					Distance = dM;
					nP = nS;
					adN.CopyValuesFrom(adN4);
				}
				return nP;
			}
			catch
			{
				return -1;
			}
		}

		// The winder and border code call these members under these names as well.
		internal bool cia(int nNum, double dGoing, double dStairHeight) { return CreateStepPoints(nNum, dGoing, dStairHeight); }
		internal StepPoint cih(int n) { return GetStepPoint(n); }
		internal int chg(double dDistance, ref CyMath.Vector2 rPt) { return GetPositionAt(dDistance, ref rPt); }
		internal bool chj(int nEleIndex, ref double dX) { return GetElementStart(nEleIndex, ref dX); }
		internal double cic(int nIndex) { return GetGoing(nIndex); }
		internal void cie(double dAt, double dAngle, double dDist, ref CyMath.Vector2 rpC, ref CyMath.Vector2 rp, ref int nEleIndex) { GetLegPosition(dAt, dAngle, dDist, ref rpC, ref rp, ref nEleIndex); }
		internal int cif(CyMath.Vector2 vStart, CyMath.Vector2 vEnd, ref double typ, ref CyMath.Vector2 adN, double dTD) { return FindElement(vStart, vEnd, ref typ, ref adN, dTD); }
		internal double chy(int nIndex) { return GetElementLength(nIndex); }
		internal double cid(int nIndex) { double dX = 0.0; GetElementStart(nIndex, ref dX); return dX; }
		internal static CyMath.Collections.Vector2List chb(CyMath.Collections.Vector2List wps) { return CreateSpline(wps); }
		internal int Cut(CyMath.Vector2 vStart, CyMath.Vector2 vEnd, ref double dDistance, ref CyMath.Vector2 rPt, double dTD) { return FindElement(vStart, vEnd, ref dDistance, ref rPt, dTD); }
		internal int GetBorderCutPoint(CyMath.Vector2 vStart, CyMath.Vector2 vEnd, ref double dDistance, ref CyMath.Vector2 rPt, double dTD) { return FindElement(vStart, vEnd, ref dDistance, ref rPt, dTD); }
		internal bool NextPoint(ref CyMath.Vector2 rPt) { return NextPosition(ref rPt); }
		internal int GetPositionXY(double dDistance, ref CyMath.Vector2 rPt) { return GetPositionAt(dDistance, ref rPt); }
		internal int GetStartPoint(double dDistance, ref CyMath.Vector2 rPt) { return GetPositionAt(dDistance, ref rPt); }
		internal bool InitElements(int nElemAnz) { return PrepareRead(nElemAnz); }
		internal bool DivideCurve(int nNum, double dGoing, double dStairHeight) { return CreateStepPoints(nNum, dGoing, dStairHeight); }
		internal bool SetLine(int nIndex, Line2Dl s) { return AddLine(nIndex, s); }
		internal bool SetArc(int nIndex, Line2Dl s1, Line2Dl s2) { return Fillet(nIndex, s1, s2); }
		internal bool SetArc(int nIndex, double dRad, Line2Dl s1, Line2Dl s2) { return Fillet(nIndex, dRad, s1, s2); }
		internal void GetCommonBorderPoints(double dAt, double dAngle, double dDist, ref CyMath.Vector2 rpC, ref CyMath.Vector2 rp, ref int nEleIndex) { GetLegPosition(dAt, dAngle, dDist, ref rpC, ref rp, ref nEleIndex); }
		internal void GetProjectionLineFromDistance(double dAt, double dAngle, double dDist, bool yDown, ref CyMath.Vector2 rpC, ref CyMath.Vector2 rp, ref int nEleIndex) { GetLegPosition(dAt, dAngle, dDist, yDown, ref rpC, ref rp, ref nEleIndex); }
		internal bool StartElement(double dRad, Line2Dl s1, out CurveBaseEle retValue) { return FilletStart(dRad, s1, out retValue); }
		internal bool StartElement(double dRad, ab.ArcCurveEle k1) { return FilletStart(dRad, k1); }
		internal bool EndElement(double dRad, Line2Dl s1, out CurveBaseEle retValue) { return FilletEnd(dRad, s1, out retValue); }
		internal bool EndElement(int n, double dRad, ab.ArcCurveEle k2) { return FilletEnd(n, dRad, k2); }
		internal bool InnerElement(Line2Dl s1, Line2Dl s2, out CurveBaseEle retValue) { return ConnectArcsDirect(s1, s2, out retValue); }
		internal bool ConnectLines(ab.ArcCurveEle k1, ab.ArcCurveEle k2, out Line2Dl nCon) { return ConnectArcs(k1, k2, out nCon); }

		internal int GetStepCount()
		{
			return CntSteps;
		}

		internal StepPoint GetStepPoint(int n)
		{
			try
			{
				return mStepPoints[n];
			}
			catch 
			{
				return null;
			}
		}

		/// <summary>
		/// Shortcut with dMinGoing of 0, so no tread counts as too narrow and only the plain
		/// dDistance offset applies.
		/// </summary>
		private bool ComputeStepCoords(double nP1, double nP2)
		{
			return ComputeStepCoords(0, nP1, nP2);
		}
		//
		// check that two lines are not parallel
		//
		private static bool AreNotParallel(Line2Dl aLine, Line2Dl rLine, double dAmb)
		{
			CyMath.Vector2 vL1 = aLine.p2 - aLine.p1;
			CyMath.Vector2 vL2 = rLine.p2 - rLine.p1;
			vL1.Normalize();
			vL2.Normalize();
			if (CyMath.Util.Abs(vL1.CrossProduct(vL2)) < dAmb)
				return false;

			return true;
		}
		//
		// computes those markers for stepping 
		//
		internal bool ComputeStepCoords(double dMinGoing,
			double dDistance,
			double dExtension)
		{
			try
			{
				int i = 0;
				int n = 0;
				int nC = CntSteps;
				// Sized nC + 2 but only indices 0..CntSteps are filled with the 1e+99 sentinel;
				// GetHeightAt skips any segment touching a coordinate above 1e+29, so unfilled
				// markers never yield a height.
				mStepCoords = new CyMath.Vector2[nC + 2];
				for (i = 0; i <= CntSteps; i++)
				{
					mStepCoords[i] = new CyMath.Vector2();
					mStepCoords[i].x = 1e+99;
					mStepCoords[i].y = 1e+99;
				}
				Line2Dl[] arS1 = new Line2Dl[nC + 2];
				Line2Dl[] arS2 = new Line2Dl[nC + 2];
				double[] arAngl = new double[nC + 2];
				for (i = 0; i < nC + 2; i++)
				{
					arS1[i] = new Line2Dl();
					arS2[i] = new Line2Dl();
				}

				double dT = 0;
				double d1 = 0;
				double d2 = 0;
				double dStartX = 0;
				double dStartY = 0;
				double dFirstGoing = 0;

				double dHoehe = GetZ(0);

				// extract step coordinates
				for (i = 0; i < nC; i++)
				{
					StepPoint rSp = GetStepPoint(i);
					if (rSp != null)
					{
						d1 = rSp.mDistance;
						d2 = rSp.mDistance + rSp.mGoing;
						// Treads with a going of 1.0 or less are dropped, so n counts only the
						// kept treads and arS1/arS2 are packed by n, not by step index.
						if (d2 - d1 > 1.0)
						{
							arS1[n].p1.x = d1;
							// Each tread becomes a rising line in (distance, height) space using
							// the first step's Z as the uniform rise; with a going of 280 and a Z
							// of 170, tread 2 runs from (560, 340) to (840, 510).
							arS1[n].p1.y = i * dHoehe;
							if (n == 0)
							{
								dStartX = arS1[0].p1.x;
								dStartY = arS1[0].p1.y;
								// Read before p2.x is assigned for n == 0, so this holds the value
								// the new Line2Dl was created with, not the going of the first tread.
								dFirstGoing = arS1[0].p2.x - dStartX;
							}
							arS1[n].p2.x = d2;
							arS1[n].p2.y = (i + 1) * dHoehe;
							n += 1;
						}
					}
				}

				// return when no step to control
				if (n < 1)
					return false;

				// first pass
				CyMath.Vector2 cP1 = new CyMath.Vector2();
				arS2[0].p1.x = arS1[0].p1.x;
				arS2[0].p1.y = arS1[0].p1.y;
				for (i = 0; i < n; i++)
				{
					if (i < n - 1)
					{
						// When either neighbouring tread is narrower than dMinGoing, the shared
						// corner is lifted by half the vertical gap between tread end and the
						// lines' intersection, and that half-gap is kept in arAngl to widen the
						// offset below.
						if ((arS1[i].p2.x - arS1[i].p1.x < dMinGoing - Math.Pow(10.0, -8.0)) || (arS1[i + 1].p2.x - arS1[i + 1].p1.x < dMinGoing - Math.Pow(10.0, -8.0)))
						{
							// modify
							if (arS1[i].IntersectLine(arS1[i + 1], cP1) != CyMath.Geo2D.Line2.IntersectLineResult.None)
							{
								d2 = cP1.y - arS1[i].p1.y;
								// Chained assignment keeps the end of segment i and the start of
								// segment i + 1 on the same point, so the profile stays connected
								// before the offset.
								arS2[i].p2.x = arS2[i + 1].p1.x = arS1[i].p2.x;
								arS2[i].p2.y = arS2[i + 1].p1.y = arS1[i].p2.y + d2 / 2.0;
								arAngl[i] = 0.5 * d2;
							}
						}
						else
						{
							arS2[i].p2.x = arS2[i + 1].p1.x = arS1[i].p2.x;
							arS2[i].p2.y = arS2[i + 1].p1.y = arS1[i].p2.y;
							arAngl[i] = 0;
						}
					}
					else
					{
						arS2[i].p2.x = arS1[i].p2.x;
						arS2[i].p2.y = arS1[i].p2.y;
						arAngl[i] = 0;
					}
				}

				double dOffset = 0;
				for (i = 0; i < n; i++)
				{
					if (Math.Abs(arAngl[i]) > Math.Pow(10.0, -8.0))
					{
						d2 = arS2[i].p2.x - arS2[i].p1.x;
						dT = arS2[i].p2.y - arS2[i].p1.y;
						d1 = Math.Sqrt(d2 * d2 + dT * dT);
						if (d1 > Math.Pow(10.0, -8.0))
						{
							double dRatio = d2 / d1;

							// The extra offset is the half-gap scaled by the cosine of the
							// segment's slope, so a steeper segment gets a smaller addition on top
							// of dDistance.
							dOffset = dDistance + arAngl[i] * dRatio;
						}
						else
							dOffset = dDistance;
					}
					else
					{
						dOffset = dDistance;
					}

					ab.UsefulFormulas.MoveParallel(arS2[i], dOffset, ref arS2[i]);
				}

				// pass two
				if (arS2[0].IntersectLine(new CyMath.Geo2D.Line2(dStartX, dStartY, dStartX, dStartY + 100.0), cP1) !=
					CyMath.Geo2D.Line2.IntersectLineResult.None)
				{
					mStepCoords[0].x = cP1.x;
					mStepCoords[0].y = cP1.y;
					mStepCoords[1].x = cP1.x + dFirstGoing;
					mStepCoords[1].y = cP1.y + dHoehe;
				}
				else
				{
					Torvolio.PrilaZo.Logging.Log(this, "error !", Torvolio.PrilaZo.LoggingType.Debug);
					return false;
				}

				int nCount = n;
				// n restarts at 1 and now counts written markers; index 0 was set by pass two.
				n = 1;
				for (i = 1; i < nCount; i++)
				{
					int nIndex = i - 1;
					if (arS2[nIndex].p1.GetDistanceTo(arS2[nIndex].p2) < Math.Pow(10.0, -8.0))
						continue;

					dT = ab.UsefulFormulas.GetDistanePointLine(arS2[nIndex].p1, arS2[nIndex].p2, arS2[i].p2);

					// When the next segment's end lies within 0.0001 of the current line, the two
					// are treated as collinear and the next start is used directly instead of an
					// intersection.
					if (Math.Abs(dT) > 0.0001)
					{
						if (arS2[nIndex].IntersectLine(arS2[i], cP1) == CyMath.Geo2D.Line2.IntersectLineResult.None)
						{
							// Lines that do not intersect but are not parallel fall back to the
							// next segment's start; truly parallel lines abort the whole
							// computation.
							if (AreNotParallel(arS2[nIndex], arS2[i], Math.Pow(10.0, -8.0)))
							{
								mStepCoords[n].x = arS2[i].p1.x;
								mStepCoords[n].y = arS2[i].p1.y;
							}
							else
							{
								Torvolio.PrilaZo.Logging.Log(this, "error !", Torvolio.PrilaZo.LoggingType.Debug);
								return false;
							}
						}
						else
						{
							mStepCoords[n].x = cP1.x;
							mStepCoords[n].y = cP1.y;
						}
					}
					else
					{
						mStepCoords[n].x = arS2[i].p1.x;
						mStepCoords[n].y = arS2[i].p1.y;
					}

					n += 1;
				}

				// The last marker is the end of the last offset segment; dExtension then prolongs
				// it along the direction from the previous marker.
				mStepCoords[n].x = arS2[n - 1].p2.x;
				mStepCoords[n].y = arS2[n - 1].p2.y;

				// append dimension
				if (dExtension > Math.Pow(10.0, -8.0))
				{
					d2 = mStepCoords[n].x - mStepCoords[n - 1].x;
					dT = mStepCoords[n].y - mStepCoords[n - 1].y;
					d1 = Math.Abs(Math.Sqrt(d2 * d2 + dT * dT));
					if (d1 > Math.Pow(10.0, -8.0))
					{
						double dRatio1 = d2 / d1;
						double dRatio2 = dT / d1;

						mStepCoords[n].x = mStepCoords[n].x + dExtension * dRatio1;
						mStepCoords[n].y = mStepCoords[n].y + dExtension * dRatio2;
					}
				}

				// save count
				mStepCoordCount = n + 1;

				// success
				arS1 = null;
				arS2 = null;
				arAngl = null;
				return true;
			}

			// exception handling
			catch 
			{
				return false;
			}
		}

		//
		// get Ax
		//
		internal double GetHeightAt(double dAx)
		{
			// sanity check
			int i;

			// retValue length
			double dLength = 0;

			// AxLine
			CyMath.Geo2D.Line2 rLn = new CyMath.Geo2D.Line2(dAx, 0.0, dAx, 100.0);

			CyMath.Vector2 vt = new CyMath.Vector2();
			// iterate xpoints
			for (i = 1; i < mStepCoordCount; i++)
			{
				// control for degenerated pieces
				if ((mStepCoords[i - 1].x > 1e+29) || (mStepCoords[i].x > 1e+29))
					continue;

				// get line segment
				CyMath.Geo2D.Line2 rSsl = new CyMath.Geo2D.Line2(mStepCoords[i - 1].x, mStepCoords[i - 1].y, mStepCoords[i].x, mStepCoords[i].y);

				// check for intersection
				if (rSsl.IntersectLine(rLn, vt) == CyMath.Geo2D.Line2.IntersectLineResult.None)
					continue;

				// control passing point
				if (ab.UsefulFormulas.IsOnLine(vt, rSsl, Math.Pow(10.0, -8.0)))
				{
					dLength = vt.y - 0.0;
					break;
				}
			}

			return dLength;
		}

		//
		// innenpunkt punkt
		//
		internal int FindPosition(double dX, double dY,
			ref double dPos)
		{
			try
			{
				// default retValue
				int nIndex = -1;

				double dResult = 0;

				double dToleranz = 0.0001;

				for (int i = 0; i < mElements.Count; i++)
				{
					if (mElements[i].ptlx_ptlyIsOnElement_finite(dX, dY, dToleranz, ref dResult))
					{
						dPos = dResult;
						return i;
					}
				}

				// return default
				return nIndex;
			}
			catch 
			{
				// return default
				return -1;
			}
		}

		internal static double GetInnerPointHeight(double pX, double pY, StairCurve A, StairCurve B)
		//
		//method calculates the height h at a given position of an innerpoint
		//
		{
			//init variables
			double h = 0;
			double d = 0;

			//select curve with point
			if (A.FindPosition(pX, pY, ref d) >= 0)
			{
				h = A.GetHeightAt(d);
				return h;
			}
			if (B.FindPosition(pX, pY, ref d) >= 0)
			{
				h = B.GetHeightAt(d);
				return h;
			}

			// return default
			return h;
		}


		//
		// fillet if same line or to short line 
		//
		internal static double GetFilletRadius(double dRadius, Line2Dl s1, Line2Dl s2)
		{
			//
			// set max to 49%
			//
			double l1 = s1.Length * 0.49;
			double l2 = s2.Length * 0.49;

			double dMin = CyMath.Util.Min(l1, l2);
			if (dRadius < dMin)
				return dRadius;
			else
				return dMin;
		}

		//
		// compute fillet radius between parallel lines
		//
		internal static double GetFilletRadius(Line2Dl lastElem, Line2Dl newLastElem)
		{
			// sanity check
			if (lastElem.GetLenght() < 0.00000001)
				return 0;
			if (newLastElem.GetLenght() < 0.00000001)
				return 0;

			// default retValue
			double retValue = 0.0;

			// get direction
			double dX1 = 0;
			double dX2 = 0;
			double dY1 = 0;
			double dY2 = 0;
			double dIntersectionDistance = 0;

            // morph last elem towards plant level distance from 
            Line2Dl rLe = new Line2Dl(), rNle = new Line2Dl();
            rLe.x1 = lastElem.x2;
            rLe.y1 = lastElem.y2;
			dX1 = (lastElem.x2 - lastElem.x1) / lastElem.Length;
			dY1 = (lastElem.y2 - lastElem.y1) / lastElem.Length;
            // Left-hand normal of 100 units at the end of lastElem; the intersection routine is
            // assumed to treat it as an infinite line since the centre can lie further away.
            rLe.x2 = rLe.x1 - 100.0 * dY1;
            rLe.y2 = rLe.y1 + 100.0 * dX1;


            // morph new last elem towards start point
            rNle.x1 = newLastElem.x1;
            rNle.y1 = newLastElem.y1;

			//
			// compute last elem's direction
			//
			dX1 = (newLastElem.x2 - newLastElem.x1) / newLastElem.GetLenght();
			dY1 = (newLastElem.y2 - newLastElem.y1) / newLastElem.GetLenght();
            rNle.x2 = rNle.x1 - 100.0 * dY1;
            rNle.y2 = rNle.y1 + 100.0 * dX1;

			// compute intersection point
			CyMath.Vector2 iP = new CyMath.Vector2();
			if (rLe.IntersectLine(rNle, iP) != CyMath.Geo2D.Line2.IntersectLineResult.None)
			{
				dX1 = rLe.x1 - iP.x;
				dY1 = rLe.y1 - iP.y;
				double d1 = Math.Sqrt(dX1 * dX1 + dY1 * dY1);

				dX2 = rNle.x1 - iP.x;
				dY2 = rNle.y1 - iP.y;
				double d2 = Math.Sqrt(dX2 * dX2 + dY2 * dY2);

                // sanity check
                if (Math.Abs(d1 - d2) > Math.Pow(10.0, -8))
					return 0;

                dIntersectionDistance = d1;


                // retValue distance
                retValue = dIntersectionDistance;
			}
			return retValue;
		}


		//
		// test for bow end points
		//
		private int FindStep(double dx)
		{
			try
			{
				// search iteratively
				for (int i = 0; i < CntSteps; i++)
				{
					StepPoint rSp = GetStepPoint(i);

					// test in stepbounding
					if ((dx <= rSp.mDistance + rSp.mGoing + (1e-8)) &&
						(dx > rSp.mDistance - (1e-8)))
					{
						// found it
						return i;
					}
				}

				// not found
				return -1;
			}
			catch 
			{
				return -1;
			}
		}
		//
		// set step koord
		//
		internal void SetStepCoord(int at, double dx, double dy)
		{
			try
			{
				mStepCoords[at].x = dx;
				mStepCoords[at].y = dy;
			}
			catch 
			{
			}
		}
	}
}
