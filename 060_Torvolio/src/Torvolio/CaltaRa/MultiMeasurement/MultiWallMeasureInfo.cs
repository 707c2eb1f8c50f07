/*
 * Groups the per-wall measure data for one reference line and turns it into an ordered chain of
 * dimension points. GetPoints rotates a sloped reference line to horizontal and projects the
 * points of the chosen mode onto it. It then drops repeats, sorts the points and rotates the
 * result back. clickablePoints receives the unprojected source points.
 */
using System.Collections.Generic;
using System.Linq;

using Torvolio.CyCore.Measurement;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using System;

namespace Torvolio.CaltaRa.MultiMeasurement
{
	public class MultiWallMeasureInfo
	{
		readonly Line2 _refLine;
		readonly bool _isMeasureRefLine;

		internal List<WallMeasureInfo> MeasureLines { get; }

		internal Line2 RefLine => _refLine;

		internal MultiWallMeasureInfo(Line2 refLine, bool isMeasureRefLine)
		{
			_refLine = refLine;
			_isMeasureRefLine = isMeasureRefLine;
			MeasureLines = new List<WallMeasureInfo>();
		}

		internal Vector3List GetPoints(MultiMeasureDisplayOptions measurementMode, out Vector3List clickablePoints)
		{
			double angle = 0;

			Line2 line = new Line2(_refLine);

			clickablePoints = new Vector3List();

			// Lines that are neither horizontal nor steeper than slope 10000 are rotated about p1
			// by minus their angle, so (0,0)-(3,3) becomes a horizontal line from (0,0) to about
			// (4.24,0). Steep lines stay as they are, and angle stays 0.
			if (!Util.NearEqual(_refLine.Slope, 0) && _refLine.Slope < 10000)
			{
				angle = line.Angle;
				line.Rotate(line.p1, -angle);
			}

			// The rotation centre is kept so the final loop can rotate back about the same point.
			Vector2 rotArrowCenter = line.p1;

			// Seeding with both endpoints makes the chain always span the whole reference line.
			List<Vector2> pointList = new List<Vector2> { line.p1, line.p2 };
			List<Vector2> wallRotatedPoints = new List<Vector2>();

			if (measurementMode == MultiMeasureDisplayOptions.Doors)
			{
				foreach (WallMeasureInfo cLosestLine in MeasureLines)
				{
					foreach (Vector3 openingPoint in cLosestLine.InnerWallMeasurePoints)
					{
						clickablePoints.Add(openingPoint);

						Vector2 wallPoint = new Vector2(openingPoint);
						wallPoint.Rotate(rotArrowCenter, -angle);
						wallRotatedPoints.Add(wallPoint);
					}

					// wallRotatedPoints is not cleared between entries, so points of earlier
					// entries are projected again; the NearEqual check keeps each position once.
					foreach (Vector2 point in wallRotatedPoints)
					{
						Vector2 mPoint;

						// Projection keeps the coordinate along the line and takes the other one
						// from line.p1, so (2.5, 0.3) on a horizontal line at y 0 becomes (2.5,
						// 0).
						if (line.Slope > 10000)
						{
							mPoint = new Vector2(line.p1.x, point.y);
						}
						else
						{
							mPoint = new Vector2(point.x, line.p1.y);
						}

						if (pointList.Find(p => p.NearEqual(mPoint)) == null)
						{
							pointList.Add(mPoint);
						}
					}
				}
			}
			else
				if (measurementMode == MultiMeasureDisplayOptions.Openings)
			{
				foreach (WallMeasureInfo cLosestLine in MeasureLines)
				{
					foreach (Vector3 openingPoint in cLosestLine.OpeningMeasurePoints)
					{
						clickablePoints.Add(openingPoint);

						Vector2 wallPoint = new Vector2(openingPoint);
						wallPoint.Rotate(rotArrowCenter, -angle);
						wallRotatedPoints.Add(wallPoint);
					}

					foreach (Vector2 point in wallRotatedPoints)
					{
						Vector2 mPoint;

						// Repeats are judged on the along-line coordinate alone, within 0.00001. A
						// line that is neither steep nor horizontal after rotation adds no points.
						if (line.Slope > 10000)
						{
							mPoint = new Vector2(line.p1.x, point.y);

							if (pointList.Find(p => Math.Abs(p.y - point.y) < 0.00001) == null)
							{
								pointList.Add(mPoint);
							}
						}
						else
							if (Util.NearEqual(line.Slope, 0))
						{
							mPoint = new Vector2(point.x, line.p1.y);
							if (pointList.Find(p => Math.Abs(p.x - point.x) < 0.00001) == null)
							{
								pointList.Add(mPoint);
							}
						}
					}
				}
			}
			else
			if (measurementMode == MultiMeasureDisplayOptions.OuterWalls)
			{
				foreach (WallMeasureInfo cLosestLine in MeasureLines)
				{
					foreach (Vector3 wallPoint in cLosestLine.WallMeasurePoints)
					{
						clickablePoints.Add(wallPoint);

						Vector2 wallVector = new Vector2(wallPoint);
						wallVector.Rotate(rotArrowCenter, -angle);
						wallRotatedPoints.Add(wallVector);
					}

					foreach (Vector2 point in wallRotatedPoints)
					{
						Vector2 mPoint;

						if (line.Slope > 10000)
						{
							mPoint = new Vector2(line.p1.x, point.y);

							if (pointList.Find(p => Math.Abs(p.y - point.y) < 0.00001) == null)
							{
								pointList.Add(mPoint);
							}
						}
						else
						{
							mPoint = new Vector2(point.x, line.p1.y);
							if (pointList.Find(p => Math.Abs(p.x - point.x) < 0.00001) == null)
							{
								pointList.Add(mPoint);
							}
						}
					}
				}
			}
			else
			{
				// In the remaining mode no points are projected. Only MeasureLine endpoints that
				// share a coordinate with a reference endpoint become clickable, compared by y
				// when the slope exceeds 1000 and by x otherwise.
				if (_refLine.Slope > 1000) // vertical line
				{
					foreach (WallMeasureInfo cLosestLine in MeasureLines)
					{
						if (Util.NearEqual(cLosestLine.MeasureLine.p1.y, _refLine.p1.y) ||
							Util.NearEqual(cLosestLine.MeasureLine.p1.y, _refLine.p2.y))
						{
							clickablePoints.Add(new Vector3(cLosestLine.MeasureLine.p1));
						}
						else
						if (Util.NearEqual(cLosestLine.MeasureLine.p2.y, _refLine.p1.y) ||
							Util.NearEqual(cLosestLine.MeasureLine.p2.y, _refLine.p2.y))
						{
							clickablePoints.Add(new Vector3(cLosestLine.MeasureLine.p2));
						}
					}
				}
				else
				{
					foreach (WallMeasureInfo cLosestLine in MeasureLines)
					{
						if (Util.NearEqual(cLosestLine.MeasureLine.p1.x, _refLine.p1.x) ||
							Util.NearEqual(cLosestLine.MeasureLine.p1.x, _refLine.p2.x))
						{
							clickablePoints.Add(new Vector3(cLosestLine.MeasureLine.p1));
						}
						else
							if (Util.NearEqual(cLosestLine.MeasureLine.p2.x, _refLine.p1.x) ||
								Util.NearEqual(cLosestLine.MeasureLine.p2.x, _refLine.p2.x))
						{
							clickablePoints.Add(new Vector3(cLosestLine.MeasureLine.p2));
						}
					}
				}
			}

			Vector2List list = new Vector2List();

			// Without the measure-reference flag, points are sorted ascending; with it, they
			// follow the reference line's direction.
			if (!_isMeasureRefLine)
			{
				if (line.Slope > 10000) // Vertical Line
				{
					list = new Vector2List(pointList.OrderBy(p => p.y).ToArray());
				}
				else
				{
					list = new Vector2List(pointList.OrderBy(p => p.x).ToArray());
				}
			}
			else
		  if (line.Slope > 10000) // Vertical Line
			{
				if (_refLine.GetDirection().IsNegative())
				{
					list = new Vector2List(pointList.OrderByDescending(p => p.y).ToArray());
				}
				else
				{
					list = new Vector2List(pointList.OrderBy(p => p.y).ToArray());
				}
			}
			else
			{
				if (_refLine.p1.x > _refLine.p2.x)
				{
					list = new Vector2List(pointList.OrderByDescending(p => p.x).ToArray());
				}
				else
				{
					list = new Vector2List(pointList.OrderBy(p => p.x).ToArray());
				}
			}

			Vector3List returnList = new Vector3List();

			// Each sorted point is turned back by angle about the same centre, which restores its
			// world position.
			foreach (Vector2 p in list)
			{
				p.Rotate(rotArrowCenter, angle);
				returnList.Add(new Vector3(p));
			}

			return returnList;
		}
	}
}
