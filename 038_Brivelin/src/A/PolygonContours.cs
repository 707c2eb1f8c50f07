/*
 * Keeps a 2D polygon together with a list of per-contour flags (active and marked) that match its
 * contours by index. The constructors, AddPoint, AddContour and Clear each update both the polygon
 * and the flag list so the two stay the same length. Any change made straight on the polygon
 * bypasses the flag list. AddPoint grows only the first contour, starting from a triangle of three
 * copies of one point. A locked instance refuses AddContour and reports one fixed value from
 * IsActive for every index.
 */
using System;
using System.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath;
using Brivelin.PrilaZo;

namespace A
{
	internal class PolygonContours
	{
		/// <summary>
		/// Value IsActive returns for every index while locked; only the bool constructor sets it.
		/// </summary>
		private bool lockedState;
		private bool isLocked;
		/// <summary>
		/// One ContourState per contour, at the same index as its contour in polygon.Contours.
		/// </summary>
		private ArrayList contourStates;
		private Poly2Ex polygon;

		public PolygonContours()
			: this(false)
		{
		}

		/// <summary>
		/// The given polygon is kept as it is, not copied; each of its existing contours gets a
		/// state that starts active and unmarked.
		/// </summary>
		public PolygonContours(Poly2Ex source)
		{
			if (source == null)
				throw new BaseArgumentNullException(HXL.L(31457));
			isLocked = false;
			lockedState = false;
			contourStates = new ArrayList();
			polygon = source;
			for (int index = 0; index < source.ContourCount; ++index)
			{
				contourStates.Add((object)new ContourState());
			}
		}

		public PolygonContours(Brivelin.CyMath.Collections.Poly2List contours)
		{
			if (contours == null)
				throw new BaseArgumentNullException(HXL.L(31466));
			isLocked = false;
			lockedState = false;
			contourStates = new ArrayList();
			polygon = new Poly2Ex(contours);
			for (int index = 0; index < polygon.ContourCount; ++index)
				contourStates.Add((object)new ContourState());
		}

		/// <summary>
		/// Starts with an empty polygon; locked and lockedState both take the argument.
		/// </summary>
		internal PolygonContours(bool locked)
		{
			isLocked = locked;
			lockedState = locked;
			contourStates = new ArrayList();
			polygon = new Poly2Ex();
		}

		public bool IsEmpty
		{
			get
			{
				return polygon.ContourCount == 0;
			}
		}

		public BBox2 BoundingBox
		{
			get
			{
				// No contours gives an empty box; a single contour uses its own box without
				// building a merged point list.
				if (polygon.ContourCount == 0)
					return new BBox2();
				if (polygon.ContourCount == 1)
					return GetContour(0).GetBBox();
				// With two or more contours the box is built over the points of every contour.
				Poly2 all = new Poly2();
				for (int index = 0; index < polygon.ContourCount; ++index)
				{
					Poly2 contour = GetContour(index);
					for (int point = 0; point < contour.PointCount; ++point)
						all.Points.Add(contour.Points[point]);
				}
				return all.GetBBox();
			}
		}

		public int ContourCount
		{
			get
			{
				return polygon.ContourCount;
			}
		}

		public int PointCount
		{
			get
			{
				// Counts only the first contour's points, the one AddPoint builds.
				return polygon.Contours[0].PointCount;
			}
		}

		public bool IsLocked
		{
			get
			{
				return isLocked;
			}
		}

		public bool IsMarked(int index)
		{
			return ((ContourState)contourStates[index]).Marked;
		}

		public void SetMarked(int index, bool value)
		{
			((ContourState)contourStates[index]).Marked = value;
		}

		public void Clear()
		{
			polygon.Contours.Clear();
			contourStates.Clear();
		}

		public void AddPoint(double x, double y)
		{
			this.AddPoint(new Vector2(x, y));
		}

		/// <summary>
		/// The first point creates a contour of three copies, so it is a triangle from the start.
		/// Tracing A, B, C, D gives [A,A,A], [A,B,A], [A,B,C], then [A,B,C,D]. If a new point
		/// equals point 0, the duplicate stays and the next point fills that slot again.
		/// </summary>
		public void AddPoint(Vector2 point)
		{
			if (polygon.ContourCount == 0)
			{
				Poly2 contour = new Poly2();
				contour.Points.Add(point);
				contour.Points.Add(point);
				contour.Points.Add(point);
				polygon.AddContour(contour);
				contourStates.Add((object)new ContourState());
			}
			else
			{
				// A second point replaces the first duplicate and a third point the second
				// duplicate. Later points are appended.
				if (polygon.Contours[0].Points[0] == polygon.Contours[0].Points[1])
					polygon.Contours[0].Points[1] = point;
				else if (polygon.Contours[0].Points[0] == polygon.Contours[0].Points[2])
				{
					polygon.Contours[0].Points[2] = point;
				}
				else
				{
					polygon.Contours[0].Points.Add(point);
				}
			}
		}

		public void AddContour(Poly2 contour)
		{
			// Only AddContour checks the lock; AddPoint and Clear still change a locked instance.
			if (isLocked)
				throw new SystemException(HXL.L(31390));
			polygon.AddContour(contour);
			contourStates.Add((object)new ContourState());
		}

		public Poly2 GetContour(int index)
		{
			return polygon.Contours[index];
		}

		/// <summary>
		/// GetX and GetY index points of the first contour only.
		/// </summary>
		public double GetX(int index)
		{
			return polygon.Contours[0].Points[index].x;
		}

		public double GetY(int index)
		{
			return polygon.Contours[0].Points[index].y;
		}

		public bool IsActive(int index)
		{
			// While locked, the per-contour flags are ignored and the fixed lockedState is
			// returned.
			if (isLocked)
				return lockedState;
			return ((ContourState)contourStates[index]).Active;
		}

		public void SetActive(int index, bool value)
		{
			((ContourState)contourStates[index]).Active = value;
		}

		/// <summary>
		/// Two wrappers are equal only when they hold the very same polygon instance; their flags
		/// play no part. GetHashCode uses the same polygon, so the two stay consistent.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (!(obj is PolygonContours))
				return false;
			PolygonContours other = (PolygonContours)obj;
			if (!ReferenceEquals(polygon, other.polygon))
				return false;
			
			return true;
		}

		public override int GetHashCode()
		{
			return polygon.GetHashCode();
		}

		public static implicit operator Poly2Ex(PolygonContours contours)
		{
			return contours.polygon;
		}

		public static implicit operator Brivelin.CyMath.Collections.Poly2List(PolygonContours contours)
		{
			return contours.polygon.Contours;
		}

		/// <summary>
		/// Converting to Poly2 gives only the first contour.
		/// </summary>
		public static implicit operator Poly2(PolygonContours contours)
		{
			return contours.GetContour(0);
		}

		public Poly2 this[int index]
		{
			get
			{
				return this.GetContour(index);
			}
		}

		private class ContourState
		{
			/// <summary>
			/// New contours start active so they count until SetActive turns them off.
			/// </summary>
			public bool Active = true;
			public bool Marked;
		}
	}
}
