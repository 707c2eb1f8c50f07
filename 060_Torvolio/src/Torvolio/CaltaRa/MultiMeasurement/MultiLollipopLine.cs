/*
 * Collects, for one wall, the points where a measure line crosses walls and openings in the 2D
 * view: once along the reference line and once along the wall's inner side, each list ordered
 * along MeasureLine. The constructor prepares both lines and then runs FillMeasurePoints for the
 * outer lists before the inner ones. That order is needed because the inner pass appends
 * WallMeasurePoints, which must already be filled. Order drops NaN and near-duplicate points
 * before sorting.
 */
using System.Collections.Generic;
using System.Linq;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;


namespace Torvolio.CaltaRa.MultiMeasurement
{
	class WallMeasureInfo
	{
		readonly bool _isVirtualReferenceLine;

		BaseObjectCollList coincidentWalls = null;

		internal BaseWall ParentWall { get; }

		internal List<Vector3> OpeningMeasurePoints { get; }

		internal List<Vector3> InnerOpeningMeasurePoints { get; }

		internal List<Vector3> WallMeasurePoints { get; set; }

		internal List<Vector3> InnerWallMeasurePoints { get; }

		internal Line2 MeasureLine { get; }

		Line2 InnerMeasureLine { get; }

		Line2 origLine { get; }

		Line2 origInnerLine { get; }

		internal WallMeasureInfo(Line2 line, BaseWall wall, ViewMan2D viewMan, BFoil foil, Line2 referenceLine)
		{
			// A reference line that differs from line marks a virtual reference, and openings are
			// then not collected.
			_isVirtualReferenceLine = referenceLine != null && !referenceLine.Equals(line);
			origLine = referenceLine == null ? line : referenceLine;
			ParentWall = wall;

			WallSide wallSide = wall.GetInnerWallSide();
			Line2List innerWallSegmentSide = new Line2List();

			foreach (WallSegment seg in wallSide.Segments)
			{
				innerWallSegmentSide.Add(new Line2(seg));
			}

			// The inner side's segments are merged into the first entry, and origInnerLine copies
			// it before the axis snapping below, so intersection queries use the unsnapped inner
			// line.
			innerWallSegmentSide[0].Merge(innerWallSegmentSide, true);

			origInnerLine = new Line2(innerWallSegmentSide[0]);

			// A slope above 10000 counts as vertical, and both x values are set to the larger one,
			// so an inner side running from x 5.00 to 5.02 becomes a vertical line at 5.02. The
			// direction checks before and after keep the direction non-negative.
			if (line.Slope > 10000) // vertical line 
			{
				if (innerWallSegmentSide[0].GetDirection().IsNegative())
				{
					innerWallSegmentSide[0].SwapPoints();
				}

				double x = innerWallSegmentSide[0].p1.x > innerWallSegmentSide[0].p2.x ? innerWallSegmentSide[0].p1.x : innerWallSegmentSide[0].p2.x;

				innerWallSegmentSide[0].p1.x = x;
				innerWallSegmentSide[0].p2.x = x;

				if (innerWallSegmentSide[0].GetDirection().IsNegative())
				{
					innerWallSegmentSide[0].SwapPoints();
				}
			}
			else
			if (Util.NearEqual(line.Slope, 0)) // horizontal line
			{
				if (innerWallSegmentSide[0].GetDirection().IsNegative())
				{
					innerWallSegmentSide[0].SwapPoints();
				}

				// Both y values take the larger one, which levels the inner side exactly.
				double y = innerWallSegmentSide[0].p1.y > innerWallSegmentSide[0].p2.y ? innerWallSegmentSide[0].p1.y : innerWallSegmentSide[0].p2.y;

				innerWallSegmentSide[0].p1.y = y;
				innerWallSegmentSide[0].p2.y = y;

				if (innerWallSegmentSide[0].GetDirection().IsNegative())
				{
					innerWallSegmentSide[0].SwapPoints();
				}
			}

			InnerMeasureLine = innerWallSegmentSide[0];

			OpeningMeasurePoints = new List<Vector3>();
			InnerOpeningMeasurePoints = new List<Vector3>();

			WallMeasurePoints = new List<Vector3>();
			InnerWallMeasurePoints = new List<Vector3>();

			MeasureLine = line;

			coincidentWalls = new BaseObjectCollList();

			FillMeasurePoints(viewMan, foil, origLine, WallMeasurePoints, OpeningMeasurePoints);
			FillMeasurePoints(viewMan, foil, origInnerLine, InnerWallMeasurePoints, InnerOpeningMeasurePoints);
		}

		void FillMeasurePoints(ViewMan2D viewMan, object walllineSource, Line2 line, List<Vector3> wallPoints, List<Vector3> openingPoints)
		{
			// Without a 2D view map nothing is collected and the lists stay empty.
			ViewMap2D map = viewMan?.ViewMap as ViewMap2D;

			if (map == null)
			{
				return;
			}

			BaseObjectCollList objects = viewMan.ObjectsIntersectedByLine(viewMan.ViewMap as ViewMap2D, new Line3(line), null);

			if (objects != null)
			{
				foreach (IBaseObject currentObject in objects)
				{
					BaseObject obj = currentObject as BaseObject;

					// The foil passed in limits objects to that foil, while a null source or a
					// BView accepts all of them; outside a front view, an object with no source
					// must lie on the active foil.
					if (walllineSource == null || walllineSource is BView || walllineSource == obj.Foil)
					{
						if (map is Torvolio.CyCore.V2D.FrontViewMap2D || (walllineSource != null || obj.Foil == (map as ViewMapGeo).ActiveFoil))
						{
							IMeasureIntersectionLinesProvider wall = obj as IMeasureIntersectionLinesProvider;

							if (wall != null)
							{
								Vector3List points = new Vector3List();

								// The intersection line is picked by which list was passed, not by
								// the line argument, which only selects the candidate objects.
								if ((map as ViewMapGeo).GetMeasureIntersectionPoints(obj, new Line3(wallPoints == WallMeasurePoints ? origLine : origInnerLine), points))
								{
									if (points.Count > 0)
									{
										// Openings are kept only for a real reference line, and
										// the wall being measured never adds its own crossings.
										if (obj is BaseOpening && !_isVirtualReferenceLine)
										{
											openingPoints.AddRange(points.ToArray());
										}
										else
									if (obj is BaseWall)
										{
											if (obj != ParentWall)
											{
												wallPoints.AddRange(points.ToArray());
											}
										}
									}

									if (!coincidentWalls.Contains(obj))
									{
										coincidentWalls.Add(obj);
									}
								}
								else
								{
									if (wall.IsObjectContainer && !coincidentWalls.Contains(obj))
									{
										coincidentWalls.Add(obj);
									}
								}
							}
						}
					}
				}
			}

			List<Vector3> orderedOpeningPoints = Order(openingPoints);

			openingPoints.Clear();
			openingPoints.AddRange(orderedOpeningPoints);

			// On the inner pass, outer wall points are merged in when any inner ones were found;
			// Order below removes the duplicates this creates.
			if (wallPoints == InnerWallMeasurePoints)
			{
				if (wallPoints.Count > 0)
				{
					wallPoints.AddRange(WallMeasurePoints);
				}
			}

			List<Vector3> correctOrderedWallPoints = Order(wallPoints);

			wallPoints.Clear();
			wallPoints.AddRange(correctOrderedWallPoints);
		}

		/// <summary>
		/// Removes NaN points and near-duplicates, then sorts by x along the measure line
		/// direction. For a vertical line all x values match, so the points are sorted by y
		/// instead.
		/// </summary>
		List<Vector3> Order(List<Vector3> points)
		{
			if (points.Count < 1)
			{
				return points;
			}
			// Clean the NaN's
			for (int indChild = 0; indChild < points.Count; indChild++)
			{
				if (double.IsNaN(points[indChild].x) ||
					double.IsNaN(points[indChild].y) ||
					double.IsNaN(points[indChild].z))
				{
					points.Remove(points[indChild--]);
				}
			}
			// Clean repeats
			for (int i = 0; i < points.Count - 1; i++)
			{
				for (int j = i + 1; j < points.Count; j++)
				{
					if (points[i].NearEqual(points[j]))
					{
						// The earlier copy of a duplicate is removed and the later one is kept; i
						// steps back so the element that shifted into this slot is compared again.
						points.Remove(points[i]);
						i--;
						break;
					}
				}
			}

			// For the x branch, a line from (10,0) to (0,0) has p1.x > p2.x, so points at x 2 and
			// 7 come out as 7, 2, running from p1 to p2.
			if (Util.Abs(MeasureLine.Slope) > 10000)
			{
				if (MeasureLine.GetDirection().IsNegative())
				{
					points = new System.Collections.Generic.List<Vector3>(points.OrderByDescending(p => p.y));
				}
				else
				{
					points = new System.Collections.Generic.List<Vector3>(points.OrderBy(p => p.y));
				}
			}
			else
			if (MeasureLine.p1.x > MeasureLine.p2.x || (Util.Abs(MeasureLine.Slope) > 10000 && MeasureLine.GetDirection().IsNegative()))
			{
				points = new System.Collections.Generic.List<Vector3>(points.OrderByDescending(p => p.x));
			}
			else
			{
				points = new System.Collections.Generic.List<Vector3>(points.OrderBy(p => p.x));
			}

			return points;
		}

		public override string ToString()
		{
			return MeasureLine.ToString();
		}
	}
}
