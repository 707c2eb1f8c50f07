/*
 * Finds which parts of a set of 3D faces can be seen when looking along the z axis. Every face
 * added with AddFace is tessellated into triangles, and each triangle is projected onto the xy
 * plane. The triangles are sorted by their highest z. Each triangle is then compared with the
 * others whose boxes overlap it in xy, to split its projection into visible pieces. These pieces
 * are collected on the owning face and finally lifted back onto that face's plane as
 * VisibleSurface results.
 */
using System;
using System.Collections.Generic;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Collections;

namespace Brivelin.PlugIns.PsiTherm3D.MathTools.VisibleSurfaceDetection
{
	public class VisibleSurfaceDetection_TEST_CSharp
	{
		private class Face
		{
			public object tag;

			public Poly3Ex polygon;

			public PlanePN plane;

			public Triangle3List triangles = new Triangle3List();

			public List<Poly2Ex> visibleAreas = new List<Poly2Ex>();

			public Face(Poly3Ex polygonEx, Plane basePlane, object owner)
			{
				tag = owner;
				polygon = polygonEx;
				// The plane is stored in point-normal form, taking as its point the normal scaled
				// by D.
				plane = new PlanePN(basePlane.Normal * basePlane.D, basePlane.Normal);
			}

			/// <summary>
			/// Ignores z, so it measures length as seen along z; (0,0,5) to (3,4,0) gives 5.
			/// </summary>
			private double Distance2D(Vector3 start, Vector3 end)
			{
				double dx = end.x - start.x;
				double dy = end.y - start.y;
				return Math.Sqrt(dx * dx + dy * dy);
			}

			/// <summary>
			/// Triangles with any edge shorter than 1E-05 in xy are dropped, which also removes
			/// faces seen edge-on from along z. Each kept triangle is tagged with this face, which
			/// TriangleItem.Owner reads back. On any exception the list is cleared, so the face
			/// adds nothing.
			/// </summary>
			public void Tesselate()
			{
				try
				{
					Triangle3List tesselated = Brivelin.CyVisu.Tesselator.Tesselate(polygon);
					triangles = new Triangle3List();
					foreach (Triangle3 current in tesselated)
					{
						if (!(Distance2D(current.p1, current.p2) < 1E-05) && !(Distance2D(current.p2, current.p3) < 1E-05) && !(Distance2D(current.p3, current.p1) < 1E-05))
						{
							current.Tag = this;
							triangles.Add(current);
						}
					}
				}
				catch
				{
					triangles.Clear();
				}
			}
		}

		private class TriangleItem
		{
			public Triangle3 triangle;

			public BBox3 bbox;

			public bool hidden;

			public Poly2Ex projection;

			/// <summary>
			/// Highest z of the triangle's box, used as the sort key in Compute.
			/// </summary>
			public double MaxZ => bbox.max.z;

			public Face Owner => triangle.Tag as Face;

			public TriangleItem(Triangle3 source)
			{
				triangle = source;
				bbox = source.GetBBox();
				projection = new Poly2Ex(new Poly2(source.CreatePolygon()));
				projection.Tag = this;
			}
		}

		private const double Epsilon = 1E-06;

		private List<Face> faces = new List<Face>();

		public void AddFace(Poly3Ex polyEx, object tag)
		{
			faces.Add(new Face(polyEx, polyEx.GetPolygonPlane(), tag));
		}

		public void AddFace(Poly3Ex polyEx, Plane plane, object tag)
		{
			faces.Add(new Face(polyEx, plane, tag));
		}

		/// <summary>
		/// Compares xy boxes only. Boxes that touch, or overlap by less than 1E-06, count as apart:
		/// a max.x of 1.0 against a min.x of 1.0000005 returns false.
		/// </summary>
		private bool Overlaps(TriangleItem first, TriangleItem second)
		{
			if (first.bbox.max.x < second.bbox.min.x + 1E-06)
			{
				return false;
			}
			if (first.bbox.max.y < second.bbox.min.y + 1E-06)
			{
				return false;
			}
			if (first.bbox.min.x > second.bbox.max.x - 1E-06)
			{
				return false;
			}
			if (first.bbox.min.y > second.bbox.max.y - 1E-06)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Lifts each 2D point onto the plane along the vertical line through it. Points where
		/// Intersection gives null are skipped, and each contour keeps its Closed flag.
		/// </summary>
		private static Poly3Ex ProjectToPlane(PlanePN plane, Poly2Ex area)
		{
			Poly3Ex polyEx = new Poly3Ex();
			foreach (Poly2 current in area.Contours)
			{
				Poly3 poly = new Poly3();
				foreach (Vector2 point in current.Points)
				{
					Vector3 projected = new Vector3(point);
					projected = plane.Intersection(projected, projected + Vector3.unitZ);
					if (projected != null)
						poly.Points.Add(projected);
				}
				poly.Closed = current.Closed;
				polyEx.Contours.Add(poly);
			}
			return polyEx;
		}

		private static bool IsAbovePlane(PlanePN plane, Poly3Ex polyEx)
		{
			foreach (Poly3 contour in polyEx.Contours)
			{
				foreach (Vector3 point in contour.Points)
				{
					Vector3 hit = plane.Intersection(point, point + Vector3.unitZ);
					// True at the first point lying more than 1E-06 higher in z than the plane at
					// the same x and y.
					if (hit != null && point.z > hit.z + 1E-06)
					{
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Lifts the area onto otherPlane, then tests those points against plane.
		/// </summary>
		private static bool IsAbove(PlanePN plane, PlanePN otherPlane, Poly2Ex area)
		{
			Poly3Ex polyEx = ProjectToPlane(otherPlane, area);
			return IsAbovePlane(plane, polyEx);
		}

		public List<VisibleSurface> Compute()
		{
			// Any exception in the whole process yields an empty list rather than a partial one.
			try
			{
				List<VisibleSurface> result = new List<VisibleSurface>();
				List<TriangleItem> items = new List<TriangleItem>();
				int count;
				foreach (Face face in faces)
					face.Tesselate();
				foreach (Face face in faces)
				{
					foreach (Triangle3 tri in face.triangles)
					{
						items.Add(new TriangleItem(tri));
					}
				}
				count = items.Count;
				// Shell sort into ascending MaxZ, halving the gap each pass; 10 items use gaps 5,
				// 2 and 1.
				for (int gap = count / 2; gap > 0; gap /= 2)
				{
					for (int i = gap; i < count; i++)
					{
						for (int j = i - gap; j >= 0 && items[j].MaxZ > items[j + gap].MaxZ; j -= gap)
						{
							int index = j + gap;
							TriangleItem swap = items[j];
							items[j] = items[index];
							items[index] = swap;
						}
					}
				}
				for (int t = 0; t < count; t++)
				{
					TriangleItem current = items[t];
					if (!current.hidden)
					{
						Poly2ExList holes = new Poly2ExList();
						Poly2ExList occluders = new Poly2ExList();
						// Every other triangle is tested, both before and after this one in the
						// sorted order.
						for (int u = 0; u < count; u++)
						{
							TriangleItem other = items[u];
							if (!other.hidden && t != u && Overlaps(current, other))
							{
								List<Poly2Ex> intersections = ZAL.ady(ZAL.RLL.F, current.projection, other.projection);
								if (intersections != null && intersections.Count > 0)
								{
									if (Math.Abs(intersections[0].Area - other.projection.Area) < -1E-05)
									{
										if (!IsAbove(current.Owner.plane, other.Owner.plane, intersections[0]))
										{
											holes.Add(intersections[0]);
										}
										continue;
									}
									foreach (Poly2Ex piece in intersections)
									{
										// The other projection is added once, at the first
										// returned piece that, lifted onto the other face's plane,
										// lies nowhere above the current face's plane; the break
										// stops duplicates.
										if (!IsAbove(current.Owner.plane, other.Owner.plane, piece))
										{
											occluders.Add(other.projection);
											break;
										}
									}
								}
							}
						}
						if (occluders.Count > 0)
						{
							// Several occluders are first passed together through ZAL.U.
							if (occluders.Count > 1)
								occluders = ZAL.U(occluders);
							// Each occluder is applied in turn to every remaining piece through
							// ZAL.ady with RLL.L. Pieces for which nothing comes back drop out, so
							// the triangle can end with no visible area.
							List<Poly2Ex> remaining = new List<Poly2Ex> { current.projection };
							foreach (Poly2Ex occluder in occluders)
							{
								List<Poly2Ex> next = new List<Poly2Ex>();
								foreach (Poly2Ex piece in remaining)
								{
									List<Poly2Ex> cut = ZAL.ady(ZAL.RLL.L, piece, occluder);
									if (cut != null && cut.Count > 0)
									{
										next.AddRange(cut);
									}
								}
								remaining = next;
							}
							foreach (Poly2Ex area in remaining)
							{
								current.Owner.visibleAreas.Add(area);
							}
						}
						else
						{
							// With no occluders the whole projection counts as visible. Each
							// collected hole adds only its first contour.
							Poly2Ex visible = new Poly2Ex(current.projection);
							if (holes.Count > 0)
							{
								foreach (Poly2Ex hole in holes)
								{
									visible.AddHole(hole.Contours[0]);
								}
							}
							current.Owner.visibleAreas.Add(visible);
						}
					}
				}
				// Every area of a face becomes its own VisibleSurface, lifted onto that face's
				// plane and carrying the face's tag.
				foreach (Face face in faces)
				{
					foreach (Poly2Ex area in face.visibleAreas)
					{
						Poly3Ex surface = ProjectToPlane(face.plane, area);
						if (surface != null)
						{
							result.Add(new VisibleSurface(face.tag, surface));
						}
					}
				}
				return result;
			}
			catch
			{
				return new List<VisibleSurface>();
			}
		}
	}
}
