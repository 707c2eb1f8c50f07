/*
 * Builds and maintains a fence of railing segments along a path of 3D lines stored in its
 * BaseFenceProperties. ConstructSolidGeometry clears old geometry and calls ConstructSolids, which
 * splits each path line into segment points (from the 3D view map, or at a fixed plane height),
 * has the properties create segments, and then builds the segment, filling and handrail solids.
 * GetVisualizationObject turns those solids, or clones of an object file, into scene nodes.
 * OnApplyingData and OnAppliedData compare old and new properties to set the reconstructing flag,
 * the stored distance and a pending height shift, which the next construction uses. Move,
 * Transform and Reshape keep the input polyline, path and segment polylines in step, and SaveFence
 * writes the fence through a registered writer.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Elements.Fence;
using Torvolio.CySolid.Collections;
using System.Runtime.Serialization;
using System.Drawing;
using Torvolio.CaltaRa.Elements.PathConstruction;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	/// A fence element whose data lives in a BaseFenceProperties entry of Properties. Members read
	/// that entry through FenceProps on each call instead of caching it.
	/// </summary>
	[Serializable]
	public class
	BaseFence
	: BaseSolidConstructionPath, ICustomTaskProvider, IReshapeable
	{
	/// <summary>
	/// Set when the segment layout must be rebuilt from scratch: by layout property changes, a
	/// reshape, a group dissolve or RebuildAll. ConstructSolidGeometry passes it to ConstructSolids
	/// and then resets it.
	/// </summary>
	private bool reconstructing;
	/// <summary>
	/// Distance value captured in OnApplyingData before the new properties replace the current
	/// ones, so OnAppliedData can shift the path by the difference.
	/// </summary>
	private double	distance;
	/// <summary>
	/// Signed change of DistanceToLevel recorded in OnApplyingData. ConstructSolids applies it once
	/// to fences that are not on the wall axis and then sets it back to zero.
	/// </summary>
	private double prevDistToLvl = 0;
		#region Constructors

		/// <summary>
		/// Hands the given properties to the base collection, then reads the stored entry back and
		/// stamps the plane type on it.
		/// </summary>
		public BaseFence(Document doc, BaseFenceProperties fenceProps, PathPlaneType planeType)
			: base(doc, new BasePropertiesCollList { fenceProps })
		{
			// The parameter is reassigned from the collection so that the plane type goes on the
			// instance the base holds. If no entry is found, the plane type is left unset.
			fenceProps = Properties.GetTypedObject(typeof(BaseFenceProperties))
				as BaseFenceProperties;
			if (fenceProps != null) {
				fenceProps.PlaneType = planeType;
			}
		}

		// Copy Constructor
		private				BaseFence (
			BaseFence b)
			: base(b)
		{
		}

		/// <summary>		Serialization constructor		</summary>
		/// <param name="info">Serialization info</param>
		/// <param name="context">Streaming context</param>
		public BaseFence(SerializationInfo info, StreamingContext context)
			: base(info, context) { }

		#endregion //Constructors

		#region ICloneable Members

		/// <summary>
		/// The undo copy keeps the same object GUID, unlike Clone below.
		/// </summary>
		public override object	CloneUndo()
		{
			// Recall the special copy constructor.
			return new BaseFence(this);
		}

		public override object	Clone()
		{
			// Clone object then issue a new ID.
			BaseFence b = new BaseFence(this);
			b.objectGuid = Guid.NewGuid();

			return b;
		}

		#endregion

		#region IConstructible Members

		/// <summary>
		/// Drops the current visualization, the solids and the face polygons before
		/// ConstructSolids, so no stale geometry survives. The reconstructing flag is used here and
		/// then cleared, so a later call without a new trigger keeps the existing segment points.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			DisposeVisualizationObject(false);

			ClearSolidGeometry();

			solidFacePolys.Clear();
			// A null path is passed, and ConstructSolids works from FenceProps.Path instead of the
			// parameter.
			ConstructSolids(null,reconstructing);
			reconstructing = false;
		}

		/// <summary>
		/// Builds all fence solids from FenceProps in a fixed order: optional height correction,
		/// segment point generation, segment creation, pole base side, per-segment solids,
		/// handrail, and finally recentring the transformation. When changeSegments is true, new
		/// segment points are requested.
		/// </summary>
		protected override void ConstructSolids(Poly3List path, bool changeSegments)
		{
			BaseProperties obj;
			// Adds default properties when none exist. The local below is then read through
			// FenceProps again, so it picks up the new entry.
			if (FenceProps == null)
			{
				obj = new BaseFenceProperties(typeof(BaseFence), true);
				Properties.Add(obj);
			}
			BaseFenceProperties fenceProps = FenceProps;
			// The terrain node goes into the ignore list that is later passed to CreateSegments.
			SceneNode terrainObject = AECManager.GetEnvironment(Document).Terrain.TerrainObject.GetVisualizationObject() as SceneNode;
			// An empty segment list forces new segment points even when the caller did not ask for
			// them.
			if (!changeSegments)
			{
				changeSegments = fenceProps.Segments.Count == 0;
			}
			if (!changeSegments)
			{
				// When the existing segments are kept, the whole fence is shifted vertically
				// instead of being regenerated.
				if (fenceProps.Path?.Count > 0 && Foil != null)
				{
					// push is the gap between the wanted height (the foil plane z plus
					// DistanceToLevel) and the z of the first path point. For example, a plane at
					// 3.0, a DistanceToLevel of 0.5 and a first point at 3.2 give a push of 0.3.
					double push = fenceProps.DistanceToLevel + Foil.WorkingPlane.PlanePoint.z;
					push = push - fenceProps.Path[0].p1.z;
					// The 1e-5 tolerance avoids moves caused by rounding noise. A pending
					// prevDistToLvl also triggers the shift.
					if (Math.Abs(push) > 0.00001 || Math.Abs(prevDistToLvl) > 0.00001)
					{
						// Wall-axis fences move by push. Other fences move by the recorded change
						// of DistanceToLevel, which is then cleared so it is applied only once.
						// Passing changeHeight false keeps DistanceToLevel itself unchanged.
						if (fenceProps.PlaneType == PathPlaneType.WallAxis)
						{
							MoveSegments(new Vector3(0.0, 0.0, push), changeHeight: false);
						}
						else
						{
							MoveSegments(new Vector3(0.0, 0.0, prevDistToLvl), changeHeight: false);
							prevDistToLvl = 0.0;
						}
					}
				}
			}
			// Segment points are rebuilt when changes are requested and the user has not edited
			// the fence, or whenever no segmented path exists yet.
			if ((!fenceProps.UserChanged && changeSegments) || fenceProps.SegmentedPath.Count == 0)
			{
				fenceProps.SegmentedPath.Clear();
				// The terrain node and the node of every outer wall go into the ignore list for
				// segment creation.
				SceneNodeList ignoreList = new SceneNodeList {
					terrainObject
				};
				foreach (OuterWall item in Document.FindBaseObjectsByType<OuterWall>())
				{
					if (item.GetVisualizationObject() is SceneNode node)
					{
						ignoreList.Add(node);
					}
				}
				for (int i = 0; i < fenceProps.Path.Count; i++)
				{
					Line3 line;
					// Wall-axis fences are flattened: both ends of every path line are set to the
					// foil plane z plus DistanceToLevel, using the active foil when the fence has
					// none. This changes the stored path itself.
					if (fenceProps.PlaneType == PathPlaneType.WallAxis)
					{
						double z = (Foil ?? CyCore.Application.ActiveFoil).WorkingPlane.PlanePoint.z + fenceProps.DistanceToLevel;
						fenceProps.Path[i].p1.z = z;
						fenceProps.Path[i].p2.z = z;
					}
					// Works on a copy so that the Extend below does not alter the stored path
					// line.
					line = new Line3(fenceProps.Path[i]);
					// Each line after the first is extended at its start by half the pole width
					// when poles are used, so adjoining runs meet at the shared corner pole.
					if (i > 0)
					{
						line.Extend(fenceProps.PoleOptions.HasFlag(PoleSettings.WithPoles) ? (fenceProps.DefaultSegment.Pole.Size.x / 2.0) : 0.0, 0.0);
					}
					// RealSegmentLength starts at SegmentLength. With averaging, it is adjusted so
					// that the segments fill the line evenly.
					if (fenceProps.WithSegments)
					{
						fenceProps.RealSegmentLength = fenceProps.SegmentLength;
						if (fenceProps.AverageSegmentLength)
						{
							// Example: a line of 10.5 with a SegmentLength of 2 gives 5 segments
							// and a surplus of 0.5. With UseNextLargestSegSize each segment grows
							// to 2.1; otherwise a sixth segment is added and each becomes 1.75.
							int numSegments = (int)(line.Length / fenceProps.SegmentLength);
							double surplus = line.Length - (double)numSegments * fenceProps.SegmentLength;
							if (surplus > 1e-05)
							{
								if (fenceProps.UseNextLargestSegSize)
								{
									fenceProps.RealSegmentLength = fenceProps.SegmentLength + surplus / (double)numSegments;
								}
								else
								{
									numSegments++;
									fenceProps.RealSegmentLength = line.Length / (double)numSegments;
								}
							}
						}
						// Segment points are regenerated unless the user has edited them, and always
						// on a full rebuild.
						if (!fenceProps.UserChanged || reconstructing)
						{
							Poly3 poly;
							if (fenceProps.PlaneType != PathPlaneType.WallAxis)
							{
								// Off the wall axis, CreateSegments places points along the line
								// from the 3D view map while skipping the ignored nodes. Each
								// point is then raised by DistanceToLevel.
								poly = CyCore.ViewMap3D.CreateSegments(null, line, Document, fenceProps.RealSegmentLength, null, true, ignoreList, true, false, true);
								foreach (Vector3 point in poly.Points)
								{
									point.z = point.z + fenceProps.DistanceToLevel;
								}
							}
							else
							{
								// On the wall axis, points are placed every RealSegmentLength from
								// the start. Once the next position is within 1e-5 of the end, the
								// exact end point closes the poly. For example, a length of 5 with
								// a step of 2 gives 0, 2, 4 and then the end at 5. A zero-length
								// line gives an empty poly.
								double startPos = 0.0;
								poly = new Poly3();
								while (startPos < line.Length)
								{
									poly.Points.Add(line.CreateCollinearPoint(startPos));
									startPos += fenceProps.RealSegmentLength;
									if (startPos + 1e-05 >= line.Length)
									{
										poly.Points.Add(new Vector3(line.p2));
										break;
									}
								}
							}
							// The poly is added before cleanup, and the same object is then
							// cleaned in place.
							fenceProps.SegmentedPath.Add(poly);
							poly.RemoveDuplicates();
							// If the final segment would be shorter than the pole width plus 0.02,
							// the point before the end is dropped. Example: points at 0, 2, 4 and
							// 4.1 with a pole width of 0.1: since 0.1 is less than 0.12, the point
							// at 4 is removed, leaving 0, 2 and 4.1.
							if (poly.PointCount > 2 && poly.LastPoint.GetDistanceTo(poly.Points[poly.PointCount - 2]) < fenceProps.DefaultSegment.Pole.Size.x + 0.02)
							{
								poly.Points.RemoveAt(poly.PointCount - 2);
							}
						}
					}
					else
					{
						// Without segments, each extended path line becomes a single straight run
						// from its start to its end.
						Poly3 straightPoly = new Poly3();
						straightPoly.Points.Add(line.p1);
						straightPoly.Points.Add(line.p2);
						fenceProps.SegmentedPath.Add(straightPoly);
					}
				}
			}
			// The properties turn SegmentedPath into Segments, with changeSegments passed through.
			fenceProps.CreateSegments(changeSegments, 0.0);
			// With two or more path lines, this decides which side of the path the pole base sits
			// on. A point to the right of the first line's midpoint, at half the pole depth plus
			// the base size, is tested against the triangle formed by the first three corner
			// points. SwapBaseDir inverts the result.
			if (fenceProps.Path.Count > 1)
			{
				Poly2 cornerPoly = new Poly2();
				RailingSegment seg = fenceProps.DefaultSegment;
				cornerPoly.Points.Add(new Vector2(fenceProps.Path[0].p1));
				cornerPoly.Points.Add(new Vector2(fenceProps.Path[0].p2));
				cornerPoly.Points.Add(new Vector2(fenceProps.Path[1].p2));
				cornerPoly.Closed = true;
				Vector2 midPoint = new Vector2(fenceProps.Path[0].CreateCollinearPoint(fenceProps.Path[0].Length / 2.0));
				Vector2 direction = new Vector2(fenceProps.Path[0].GetDirection()).Normalized();
				new Vector3(midPoint.AddedToPoint(seg.Pole.Size.y / 2.0 + seg.Pole.BaseSize.z, direction.Perpendiculared()));
				Vector2 rightPoint = midPoint.AddedToPoint(seg.Pole.Size.y / 2.0 + seg.Pole.BaseSize.z, direction.PerpendicularedRight());
				bool isPointInside = cornerPoly.IsPointInside(rightPoint);
				if (seg.Pole.SwapBaseDir)
				{
					isPointInside = !isPointInside;
				}
				fenceProps.PoleBaseIsOuter = isPointInside;
			}
			// Segment k of list j is built on edge k of SegmentedPath[j], so each segmented
			// polyline must have at least as many edges as its list has segments. Only the very
			// last segment of the fence is flagged as last to BuildSegmentSolids. All resulting
			// solids go into the shared solids list.
			for (int j = 0; j < fenceProps.Segments.Count; j++)
			{
				Poly3 segmentPoly = fenceProps.SegmentedPath[j];
				var edges = segmentPoly.GetEdges();
				for (int k = 0; k < fenceProps.Segments[j].Count; k++)
				{
					Line3 edge = edges[k];
					Solid solid = null;
					if (k == edges.Count - 1 && fenceProps.Segments.Count > 1 && fenceProps.Path.Count > j && fenceProps.Segments.Count != j + 1)
					{
						solid?.Dispose();
					}
					RailingSegment segment = (RailingSegment)fenceProps.Segments[j][k];
					Poly3 edgePoly = new Poly3();
					edgePoly.Points.Add(new Vector3(edge.p1));
					edgePoly.Points.Add(new Vector3(edge.p2));
					segment.Solids = BaseRailing.BuildSegmentSolids(fenceProps, edge, segment, j == fenceProps.Segments.Count - 1 && k == fenceProps.Segments[j].Count - 1, false);
					solids.AddRange(segment.Solids);
				}
			}
			// The handrail profile is reversed and turned half a turn about its centre, then swept
			// along one polyline that joins all segmented runs.
			if (fenceProps.WithHandrail)
			{
				Handrail handrail = fenceProps.DefaultSegment.Handrail;
				Poly2 profile = handrail.Profile.GetPoly2();
				profile.Winding = CyMath.Util.WindingRule.Opposite;
				profile.Rotate(profile.GetCenter(), Math.PI);
				Solid handrailSolid = new Solid();
				Poly3 railPoints = new Poly3();
				Poly3 sweepPath = new Poly3();
				// For each run after the first, the sweep path uses the path line's own start
				// instead of the run's first point, which the pole extension may have moved.
				for (int l = 0; l < fenceProps.SegmentedPath.Count; l++)
				{
					Poly3 pathPoly = fenceProps.SegmentedPath[l];
					for (int m = 0; m < pathPoly.PointCount; m++)
					{
						railPoints.Points.Add(pathPoly.Points[m]);
						if (l > 0 && m == 0)
						{
							sweepPath.Points.Add(fenceProps.Path[l].p1);
						}
						else
						{
							sweepPath.Points.Add(pathPoly.Points[m]);
						}
					}
				}
				railPoints.RemoveDuplicates();
				railPoints.RemoveUnnecessaryPoints();
				sweepPath.RemoveDuplicates();
				sweepPath.RemoveUnnecessaryPoints();
				BaseList<Plane> baseList = new BaseList<Plane>();
				// For each sweep edge, a plane through the edge and a parallel offset of 0.2 at
				// the same heights orients the profile upright. Edges shorter than 0.005 lose
				// their end point instead of getting a plane.
				for (int pointIndex = 0; pointIndex < sweepPath.Points.Count - 1; pointIndex++)
				{
					Line3 pathLine = new Line3(sweepPath.Points[pointIndex], sweepPath.Points[pointIndex + 1]);
					if (pathLine.Length < 0.005)
					{
						sweepPath.Points.RemoveAt(pointIndex + 1);
					}
					else
					{
						Line3 parallelLine = pathLine.CreateParallel(0.2);
						parallelLine.p1.z = pathLine.p1.z;
						parallelLine.p2.z = pathLine.p2.z;
						baseList.Add(new Plane(pathLine.p1, pathLine.p2, parallelLine.p2));
					}
				}
				handrailSolid.Sweep(new Poly2(profile), sweepPath, baseList, 4, 4, 4, 4);
				// Raises the rail so its centre sits at the handrail position plus its height,
				// minus half its size.
				handrailSolid.Translate(0.0, 0.0, handrail.Position.z + handrail.Height - handrail.Size.z / 2.0);
				// The handrail is added last, and GetVisualizationObject relies on it being the
				// final entry of solids.
				solids.Add(handrailSolid);
				Matrix34 matrix = Matrix34.FromTwoPointsInvers(new Vector3(profile.FirstPoint), new Vector3(profile.LastPoint));
				handrailSolid.TextureMatrixInverted = matrix;
			}
			// Recentres the transformation on the bounding box of all segment polylines.
			if (fenceProps.SegmentedPath != null)
			{
				transformation.MoveTo(fenceProps.SegmentedPath.GetBBox().GetCenter());
			}
		}

		/// <summary>
		/// Builds the filling of one segment edge. A rectangular outline in a local frame, spanning
		/// the trimmed edge length, is swept across the filling depth, centred on the edge axis,
		/// rotated to the segment angle and moved onto the edge. Frame layouts add lower and upper
		/// bars, and a set fastener layout adds fastener solids.
		/// </summary>
		private static SolidCollList BuildFrameFastenerSolids(RailingSegment segment, Line3 edge, double deltaLength, Poly3 sweepPoly, BaseFenceProperties fenceprops)
		{
			SolidFilling fencefilling = segment.Filling.SolidFilling;
			Poly3 poly = fencefilling.GetPoly3(edge);
			Solid solid = new Solid();
			Poly3 outline = new Poly3();
			Line3 line = new Line3(edge);
			// The start is trimmed by deltaLength when poles are used; the end is trimmed only for
			// the last segment. Frame layouts trim a further Offset.x at both ends.
			double startCut = (fenceprops.PoleOptions.HasFlag(PoleSettings.WithPoles) ? deltaLength : 0.0);
			double endCut = ((fenceprops.PoleOptions.HasFlag(PoleSettings.WithPoles) && segment.IsLastSegment) ? deltaLength : 0.0);
			if (fenceprops.PoleOptions.HasFlag(PoleSettings.WithPoles))
			{
				startCut += ((fencefilling.FrameLayout == FrameType.Frame) ? fencefilling.Offset.x : 0.0);
				endCut += ((fencefilling.FrameLayout == FrameType.Frame) ? fencefilling.Offset.x : 0.0);
			}
			line.Extend(0.0 - startCut, 0.0 - endCut);
			double verticalTranslation = fencefilling.GetTranslation(CyMath.Util.AxisType.Z);
			double bottomOffset = fencefilling.Offset.z + ((fencefilling.FrameLayout == FrameType.Frame) ? fencefilling.FrameSize.x : 0.0);
			// Frame layouts subtract the frame size and both frame offsets from the filling size.
			// Other layouts subtract the bottom offset and the vertical translation.
			double fillingHeight = fencefilling.Size.z - ((fencefilling.FrameLayout == FrameType.Frame) ? (fencefilling.FrameSize.x + fencefilling.FrameOffset.y + fencefilling.FrameOffset.z) : (bottomOffset + verticalTranslation));
			double length = line.Length;
			// The outline is in local coordinates: x runs from 0 to the trimmed length, and z
			// follows the heights of the two edge ends, so a sloped edge gives a sloped filling.
			outline.Points.Add(new Vector3(0.0, 0.0, line.p1.z + verticalTranslation + fillingHeight));
			outline.Points.Add(new Vector3(length, 0.0, line.p2.z + verticalTranslation + fillingHeight));
			outline.Points.Add(new Vector3(length, 0.0, line.p2.z + verticalTranslation));
			outline.Points.Add(new Vector3(0.0, 0.0, line.p1.z + verticalTranslation));
			line.GetDirection().Normalized().RotateZ(Math.PI / 2.0);
			outline.Closed = true;
			solid.Sweep(outline, new Vector3(0.0, fencefilling.Depth, 0.0), 5, 5, 5);
			Vector3 newLocation = edge.CreateCollinearPoint(fencefilling.GetTranslation(CyMath.Util.AxisType.X) + deltaLength);
			// Centres the depth on the edge before rotating about the first outline point and
			// moving to newLocation.
			solid.Translate(0.0, (0.0 - fencefilling.Depth) / 2.0, 0.0);
			solid.Rotate(outline.FirstPoint, Vector3.unitZ, 0.0 - new Line2(segment.SegmentLine).Angle);
			solid.Translate(newLocation);
			SolidCollList obj = new SolidCollList
			{
				solid
			};
			// The fastener frame offset starts from the filling offsets and is raised by
			// FrameOffset.z for Frame layouts.
			Vector3 point = new Vector3();
			point.x = fencefilling.Offset.x;
			point.y = 0.0;
			point.z = fencefilling.Offset.y;
			if (fencefilling.FrameLayout == FrameType.Frame)
			{
				// Both frame bars sweep the frame profile along sweepPoly. The lower bar sits at
				// FrameOffset.y plus half the profile width; the upper bar sits at the top, less
				// FrameOffset.z and half the frame size.
				Solid lowerFrame = new Solid();
				Poly3 frameProfile = new Poly3(segment.Filling.Profile.GetPoly3(true));
				lowerFrame.Sweep(new Poly3(frameProfile), sweepPoly, 3, 3, 3, 3);
				Solid upperFrame = new Solid(lowerFrame);
				lowerFrame.Translate(0.0, 0.0, fencefilling.FrameOffset.y + frameProfile.FlatWidth / 2.0);
				upperFrame.Translate(0.0, 0.0, fencefilling.Size.z - fencefilling.FrameOffset.z - fencefilling.FrameSize.x / 2.0);
				obj.Add(lowerFrame);
				lowerFrame = new Solid(lowerFrame);
				lowerFrame.Translate(0.0, 0.0, poly.FlatHeight + fencefilling.Offset.z);
				obj.Add(upperFrame);
				point.z += fencefilling.FrameOffset.z;
			}
			// Any non-zero FastenerLayout adds fasteners. For the last segment, the fastener line
			// is shortened by deltaLength and the filling width by the pole width.
			if (fencefilling.FastenerLayout != 0)
			{
				Line3 fastenerLine = new Line3(edge);
				if (segment.IsLastSegment)
				{
					fastenerLine.Extend(0.0, 0.0 - deltaLength);
				}
				Vector3 fastenerFillingSize = new Vector3(segment.IsLastSegment ? (segment.Width - segment.Pole.Width) : segment.Width, fencefilling.Depth, fencefilling.FillingHeight);
				obj.AddRange(CreateFilledFrame(fastenerLine, segment, fastenerFillingSize, point, fencefilling.GetFastenerSolid(edge, deltaLength, segment.Pole.BaseOffset, true, false), createVerticalBars: true));
			}
			return obj;
		}

		/// <summary>
		/// Returns four solids: the given fastener at the edge start, a copy at the far end (the
		/// edge length minus its box width), and a raised copy of each, lifted by four sixths of
		/// the filling height after the real offsets. For example, a filling height of 0.9 lifts
		/// the copies by 0.6. With createVerticalBars set and a Horizontal layout, the list is
		/// empty.
		/// </summary>
		private static SolidCollList CreateFilledFrame(Line3 edge, RailingSegment segment, Vector3 fastenerMainFillingSize, Vector3 fastenerFrameOffset, Solid fastenerSolidSweep, bool createVerticalBars = false)
		{
			RailingFilling railingFilling = segment.Filling;
			SolidCollList obj = new SolidCollList();
			if (!createVerticalBars || railingFilling.SolidFilling.FastenerLayout != FastenerType.Horizontal)
			{
				Solid solid = new Solid(fastenerSolidSweep);
				obj.Add(fastenerSolidSweep);
				fastenerSolidSweep = new Solid(fastenerSolidSweep);
				double fillingHeight = fastenerMainFillingSize.z - railingFilling.RealOffset.y - railingFilling.RealOffset.z;
				fastenerSolidSweep.Translate(0.0, 0.0, fillingHeight / 6.0 * 4.0);
				obj.Add(fastenerSolidSweep);
				double endPosition = edge.Length - solid.GetBounds().BoxWidth;
				Vector3 vector = edge.CreateCollinearPoint(endPosition);
				// Only the xy offset from the edge start is kept, so the far copy keeps its
				// height.
				vector.x -= edge.p1.x;
				vector.y -= edge.p1.y;
				solid.Translate(vector.x, vector.y, 0.0);
				obj.Add(solid);
				fastenerSolidSweep = new Solid(solid);
				fastenerSolidSweep.Translate(0.0, 0.0, fillingHeight / 6.0 * 4.0);
				obj.Add(fastenerSolidSweep);
			}
			return obj;
		}

		#endregion

	#region	properties

		/// <summary>
		/// Looked up on every access. Returns null when the collection holds no BaseFenceProperties
		/// entry.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strprops", AssignablePropertyType.Workflow)]
		public BaseFenceProperties FenceProps
		{ get { return Properties.GetTypedObject(typeof(BaseFenceProperties)) as BaseFenceProperties; } }

	#endregion

		/// <summary>
		/// If Distance changed since OnApplyingData, the path is offset again. A two-point input
		/// becomes its parallel line at minus Distance, written into Path[0]. A longer path is
		/// joined into a polyline, its edges are moved by the difference (sign flipped for
		/// clockwise winding), and a full rebuild is requested.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			BaseFenceProperties props = FenceProps;
			if (Math.Abs(distance - props.Distance) > 1e-5)
			{
				if (props.InputPoly.PointCount == 2)
				{
					Line3 line = new Line3(props.InputPoly.FirstPoint, props.InputPoly.LastPoint);
					line = line.CreateParallel3D(0.0 - props.Distance);
					props.Path[0].CopyValuesFrom(line);
				}
				else
				{
					Poly3 poly = new Poly3();
					for (int i = 0; i < props.Path.Count; i++)
					{
						Line3 edge = props.Path[i];
						if (i == 0)
						{
							poly.Points.Add(edge.p1);
						}
						poly.Points.Add(edge.p2);
					}
					// Example: an old value of 0.2 and a new value of 0.5 move the edges by 0.3,
					// or by -0.3 for a clockwise poly.
					double push = props.Distance - distance;
					poly.MoveEdgesParallel((poly.Winding == CyMath.Util.WindingRule.ClockwiseOrNegative) ? (0.0 - push) : push);
					props.Path.Clear();
					props.Path.AddRange(poly.GetEdges());
					reconstructing = true;
				}
			}
			// The default segment is refreshed on every apply, whether or not the distance
			// changed, before the base handles the event.
			props.CreateDefaultSegment();
			base.OnAppliedData(eventArgs);
		}

		/// <summary>
		/// Runs before the new properties replace the current ones. It compares each incoming
		/// BaseFenceProperties with the current entry and records what the next construction will
		/// need.
		/// </summary>
		protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
		{
			BaseFenceProperties currentProps = FenceProps;
			foreach (object dataObject in cancelEventArgs.DataObjects)
			{
				if (!(dataObject is BaseFenceProperties newProps))
				{
					continue;
				}
				// A change in any of these layout options, or in SegmentLength beyond 1e-5, forces
				// a full segment rebuild.
				if (newProps.WithSegments != currentProps.WithSegments || newProps.UseNextLargestSegSize != currentProps.UseNextLargestSegSize || newProps.FollowTerrain != FenceProps.FollowTerrain || newProps.AverageSegmentLength != currentProps.AverageSegmentLength || newProps.PlaneType != currentProps.PlaneType || Math.Abs(newProps.SegmentLength - currentProps.SegmentLength) > 1e-5)
				{
					reconstructing = true;
				}
				// Stores the signed height change for ConstructSolids to apply; for example, going
				// from 0.3 to 0.5 stores 0.2.
				if (Math.Abs(newProps.DistanceToLevel - currentProps.DistanceToLevel) > 1e-5)
				{
					prevDistToLvl = newProps.DistanceToLevel - currentProps.DistanceToLevel;
				}
				// When the fence-wide UserChanged flag is being cleared, the flag is also cleared
				// on every incoming segment.
				if (!newProps.UserChanged && currentProps.UserChanged)
				{
					foreach (List<PathSegment> segmentList in newProps.Segments)
					{
						foreach (PathSegment item in segmentList)
						{
							item.UserChanged = false;
						}
					}
				}
			}
			// Captured from the current properties so that OnAppliedData can compare it with the
			// new Distance.
			distance = currentProps.Distance;
			base.OnApplyingData(cancelEventArgs);
		}

		/// <summary>
		/// Builds the scene node once and caches it, returning the cached node until it is
		/// disposed. With UseSegmentObject3D, every edge of the segmented path gets a scaled clone
		/// of an object file. Otherwise, every railing segment gets a group of its solids, plus
		/// optional bar and pole object nodes.
		/// </summary>
		public override ISceneNode GetVisualizationObject()
		{
			if (visualizationObject == null)
			{
				visualizationObject = SceneManager.CreateGroupNode();
				visualizationObject.GUID = ObjectGuid;
				IsHighlighted = false;
				BaseFenceProperties fenceProps = FenceProps;
				if (fenceProps.UseSegmentObject3D)
				{
					visualizationObject.Selectable = true;
					ISceneNode node = SceneManager.LoadSceneNode(IOManager.IORegistry[CyFileType.ObjectFile].DefaultPaths.GetAbsolutePath(fenceProps.ObjFile));
					node.Selectable = true;
					node.HardCenterObject();
					// Clones are scaled to the fence height without the handrail.
					double heightWithoutHandrail = fenceProps.Height - (fenceProps.WithHandrail ? fenceProps.DefaultSegment.Handrail.Height : 0.0);
					double poleRadius = fenceProps.DefaultSegment.Pole.Width;
					for (int i = 0; i < fenceProps.SegmentedPath.Count; i++)
					{
						Poly3 refPoly = fenceProps.SegmentedPath[i];
						for (int j = 0; j < refPoly.Points.Count - 1; j++)
						{
							ISceneNode nodeClone = (ISceneNode)node.Clone();
							Vector3 startPoint = refPoly.Points[j];
							// Each clone is stretched in x to the edge length plus half the pole
							// width and in z to the height, centred half its extent past the start
							// point, then turned about the start by the edge angle. For example,
							// an edge of 2.0 with a pole width of 0.1 and an object 1.0 wide gives
							// an x scale of 2.05.
							Line2 direction = new Line2(new Vector2(startPoint), new Vector2(refPoly.Points[j + 1]));
							double angle = direction.Angle;
							direction.Rotate(direction.p1, angle);
							Vector3 worldExtends = nodeClone.GetWorldExtends();
							nodeClone.TransformControl.ScaleBy((direction.Length + poleRadius / 2.0) / worldExtends.x, 1.0, heightWithoutHandrail / worldExtends.z);
							worldExtends = nodeClone.GetWorldExtends();
							nodeClone.TransformControl.MoveTo(startPoint.x + worldExtends.x / 2.0, startPoint.y, startPoint.z + worldExtends.z / 2.0);
							nodeClone.TransformControl.Rotate(startPoint, Vector3.unitZ, 0.0 - angle);
							visualizationObject.AddChild(nodeClone);
						}
					}
					if (fenceProps.WithHandrail)
					{
						// With a handrail, every solid in the list also gets a node.
						foreach (Solid solid in solids)
						{
							visualizationObject.AddChild(solid.VisualizationObject(visualizationMaterials));
						}
					}
				}
				else
				{
					foreach (List<PathSegment> segmentList in fenceProps.Segments)
					{
						foreach (RailingSegment segment in segmentList)
						{
							// The solids of each segment share one group node, whose GUID is
							// written back to the segment so the segment can be matched to its
							// node.
							ISceneNode parent = SceneManager.CreateGroupNode();
							foreach (Solid segmentSolid in segment.Solids)
							{
								parent.AddChild(segmentSolid.VisualizationObject(visualizationMaterials));
							}
							segment.Guid = parent.GUID;
							if ((object)segment == fenceProps.CurrentSegment && IsHighlighted)
							{
								highLightNode = parent;
							}
							visualizationObject.AddChild(parent);
							ISceneNode stabNode = null;
							// Bars crossing the filling come from the other grid: a horizontal
							// filling uses the vertical grid and a vertical filling uses the
							// horizontal one. Other filling types have no grid.
							RailingBarGrid grid = segment.Filling.FillingType switch {
								FillingType.Horizontal => segment.Filling.VerticalGrid,
								FillingType.Vertical => segment.Filling.HorizontalGrid,
								_ => null,
							};
							RailingBarGrid defaultGrid = segment.Filling.FillingType switch {
								FillingType.Horizontal => fenceProps.DefaultSegment.Filling.VerticalGrid,
								FillingType.Vertical => fenceProps.DefaultSegment.Filling.HorizontalGrid,
								_ => null,
							};
							if (grid != null && grid.ProfileType == ProfileType.File)
							{
								// The default segment's node is used when the segment was
								// user-edited, or when it names the same file (ignoring case) and
								// has the same node size as the default. The default node is
								// loaded once and cached on the default grid.
								if (defaultGrid != null && defaultGrid.ObjectFile != null && (segment.UserChanged || (grid.ObjectFile.ToLower().Equals(defaultGrid.ObjectFile.ToLower()) && grid.NodeSize.NearEqual(defaultGrid.NodeSize))))
								{
									if (defaultGrid.ObjectNode == null && File.Exists(defaultGrid.ObjectFile))
									{
										defaultGrid.ObjectNode = (SceneNode)SceneManager.LoadSceneNode(defaultGrid.ObjectFile);
									}
									stabNode = defaultGrid.ObjectNode;
								}
								stabNode?.HardCenterObject();
								// Bar nodes are added to the fence group directly, not to the
								// segment group.
								foreach (ISceneNode stab in segment.LoadStabs(false, stabNode, fenceProps.PlaneType, segment.SegmentLine.p1.z, fenceProps.WithHandrail, false))
								{
									visualizationObject.AddChild(stab);
								}
							}
							// Pole placement is decided separately for the start and the end of
							// the segment.
							bool placePole = segment.PlacePole(fenceProps.PoleOptions, fenceProps.Path.Count, true, fenceProps.PoleOffset > 1e-5);
							bool placeLastPole = segment.PlacePole(fenceProps.PoleOptions, fenceProps.Path.Count, false, fenceProps.PoleOffset > 1e-5);
							if (((fenceProps.PoleOptions.HasFlag(PoleSettings.WithPoles) | placePole) || placeLastPole) && segment.Pole.ProfileType == ProfileType.File)
							{
								ISceneNode sceneNode = null;
								if (placePole)
								{
									// A user-edited segment with a different pole file loads its
									// own pole; otherwise the default pole is used. The last
									// segment also gets a closing pole from the default segment.
									sceneNode = ((segment.UserChanged && !segment.Pole.ObjectFile.ToLower().Equals(fenceProps.DefaultSegment.Pole.ObjectFile.ToLower())) ? segment.Pole.LoadPoleNode(segment.SegmentLine, false) : fenceProps.DefaultSegment.Pole.LoadPoleNode(segment.SegmentLine, false));
								}
								if (sceneNode != null)
								{
									visualizationObject.AddChild(sceneNode);
								}
								if (segment.IsLastSegment)
								{
									sceneNode = fenceProps.DefaultSegment.Pole.LoadPoleNode(segment.SegmentLine, true);
									if (sceneNode != null)
									{
										visualizationObject.AddChild(sceneNode);
									}
								}
							}
						}
					}
					if (fenceProps.WithHandrail)
					{
						// The handrail is the last solid that ConstructSolids added.
						visualizationObject.AddChild(solids[solids.Count - 1].VisualizationObject(visualizationMaterials));
					}
					visualizationObject.Selectable = true;
				}
				UpdateVisualizationObject();
			}
			return visualizationObject;
		}

		/// <summary>
		/// Materials and texture transforms are applied by the railing helper.
		/// </summary>
		protected override void UpdateSceneNode(ISceneNode sceneNode, Transform3DList texTransformList)
		{
			BaseRailing.UpdatePreviewAndSceneNode(sceneNode, visualizationMaterials, texTransformList);
		}

		/// <summary>
		/// After the base reshape, Path is rebuilt from the new polyline, offset by Distance. A
		/// two-point line is replaced by its parallel at minus Distance. Longer polys move their
		/// edges by Distance, with the sign flipped when an old poly of more than two points has a
		/// different winding. Geometry that is not a Poly3, or has fewer than two points, leaves
		/// the path unchanged.
		/// </summary>
		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			base.Reshape(reshapeData, createUndoEntry);
			if (!(reshapeData.newGeo is Poly3 reshapedPoly))
			{
				return;
			}
			BaseFenceProperties fenceProperties = FenceProps;
			Poly3 oldPoly = (Poly3)reshapeData.oldGeo;
			Poly3 poly = new Poly3(reshapedPoly);
			double offset = ((oldPoly.PointCount > 2 && oldPoly.Winding != reshapedPoly.Winding) ? (0.0 - fenceProperties.Distance) : fenceProperties.Distance);
			if (poly.PointCount < 2)
			{
				return;
			}
			if (poly.PointCount == 2)
			{
				Line3 offsetLine = new Line3(poly.FirstPoint, poly.LastPoint);
				offsetLine = offsetLine.CreateParallel3D(0.0 - fenceProperties.Distance);
				poly.FirstPoint.CopyValuesFrom(offsetLine.p1);
				poly.LastPoint.CopyValuesFrom(offsetLine.p2);
			}
			else
			{
				poly.MoveEdgesParallel(offset);
			}
			fenceProperties.Path.Clear();
			for (int i = 0; i < poly.Points.Count - 1; i++)
			{
				fenceProperties.Path.Add(new Line3(poly.Points[i], poly.Points[i + 1]));
			}
			// InputPoly keeps the reshaped points without the offset, and GeometricData hands them
			// back for later reshapes.
			fenceProperties.InputPoly.CopyValuesFrom(reshapedPoly);
			// Forces new segment points for this rebuild only.
			reconstructing = true;
			ConstructSolidGeometry();
			reconstructing = false;
		}

		/// <summary>
		/// Walks the node tree. Children tagged true get the shared half-transparent next-segment
		/// material. Other children copy the material and texture transform at their
		/// SolidMaterialIndex when that index is within the lists. A null node does nothing.
		/// </summary>
		public static void UpdatePreviewAndSceneNode(ISceneNode sceneNode, MaterialList visualizationMaterials, Transform3DList texTransformList)
		{
			// Transparency is set on every call, before the null check.
			BaseRailingProperties.nextSegTranspMat.Transparency = 0.5;
			if ((object)sceneNode == null)
			{
				return;
			}
			for (int i = 0; i < sceneNode.ChildCount; i++)
			{
				ISceneNode child = sceneNode.GetChild(i);
				if (child.Tag is bool flag && flag)
				{
					child.Material = BaseRailingProperties.nextSegTranspMat;
					continue;
				}
				if (child.SolidMaterialIndex >= 0 && child.SolidMaterialIndex < visualizationMaterials.Count)
				{
					child.Material.CopyFrom(visualizationMaterials[child.SolidMaterialIndex], false);
				}
				if (texTransformList != null && child.SolidMaterialIndex >= 0 && child.SolidMaterialIndex < texTransformList.Count)
				{
					child.TextureTransform.CopyValuesFrom(texTransformList[child.SolidMaterialIndex]);
				}
				for (int j = 0; j < child.ChildCount; j++)
				{
					UpdatePreviewAndSceneNode(child.GetChild(j), visualizationMaterials, texTransformList);
				}
			}
		}

		/// <summary>
		/// The setter maps a picked node to its parent group, but only for segmented fences built
		/// from solids and only when the node has a grandparent. Otherwise the highlight is
		/// cleared.
		/// </summary>
		public override ISceneNode HighLightNode
		{
			get { return base.HighLightNode; }
			set {
				if (value.Parent != null && value.Parent.Parent != null && FenceProps.WithSegments && ! FenceProps.UseSegmentObject3D)
				{
					base.HighLightNode = value.Parent;
				}
				else
				{
					base.HighLightNode = null;
				}
			}
		}

		/// <summary>
		/// Lets callers request a full rebuild on the next ConstructSolidGeometry.
		/// </summary>
		public bool RebuildAll
		{
			get { return reconstructing; }
			set { reconstructing = value; }
		}

		#region fenceLoader

		/// <summary>
		/// Writes a fence with the first writer registered for the custom fence file type. A save
		/// dialog opens when saveAs is set, the file is empty, its extension is not supported or
		/// its folder is not writable. Cancelling returns without writing, and a failed write shows
		/// a message box.
		/// </summary>
		public static void SaveFence(string file, FenceSegment fence, Image previewImage, bool saveAs, bool saveNodes, BaseFenceProperties props, MaterialList visuMats)
		{
			IORegister dataTypeWriters = IOManager.IORegistry[AECManager.CustomFenceFileTypeID];
			if (dataTypeWriters?.Writers == null || dataTypeWriters.Writers.Count == 0)
			{
				return;
			}
			var writer = dataTypeWriters.Writers[0] as FenceWriter;
			bool fromDialog = string.IsNullOrEmpty(file);
			if (writer != null)
			{
				if (!writer.SupportedFileTypes.IncludesExtension(System.IO.Path.GetExtension(file)))
				{
					fromDialog = true;
				}
				else if (!IOManager.IsDirWriteable(file))
				{
					fromDialog = true;
				}
			}
			if (saveAs | fromDialog)
			{
				// The dialog starts in the first default path of the registration, or in its
				// general default path if none is listed.
				var saveFileDialog = new CySaveFileDialog(AECManager.CustomRailingFileTypeID, dataTypeWriters.Writers);
				if (dataTypeWriters.DefaultPaths.Count > 0)
				{
					saveFileDialog.InitialFolder = new FileSystemFolder(dataTypeWriters.DefaultPaths[0].Path);
				}
				else
				{
					saveFileDialog.InitialFolder = new FileSystemFolder(dataTypeWriters.DefaultPaths.GetDefaultPath());
				}
				if (DialogResult.OK == saveFileDialog.ShowDialog(CyCore.Application.MDIWindow))
				{
					// The writer chosen in the dialog replaces the first one. If it is not a
					// FenceWriter, nothing is written.
					writer = saveFileDialog.ChosenWriter as FenceWriter;
					file = saveFileDialog.ChosenFile;
				}
				else
				{
					return;
				}
			}
			else if (!IOManager.IsDirWriteable(file))
			{
				return;
			}
			if (writer != null && !writer.Write(fence, previewImage, file, saveNodes, props, visuMats))
			{
				MessageBox.Show(CyCore.Application.MDIWindow, ResourceHelper.GetString("msgConstructionWriteFailure"), ResourceHelper.GetString("strPlugInName"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

		#endregion
		/// <summary>
		/// Draws the input polyline in 2D. For object-file fences without a handrail, a mesh
		/// projection of the 3D node is added as well.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			DrawingPriority = 100;
			base.Insert2DRep(viewMan);

			BaseFenceProperties fenceProps = FenceProps;
			viewMan.InsertPoly3(this, fenceProps.InputPoly, fenceProps.LineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.BehaviorFlags7);
			if (!fenceProps.WithHandrail && FenceProps.UseSegmentObject3D)
			{
				V2DMeshObject mesh = new V2DMeshObject(GetVisualizationObject(), visualizationObject.GetWorldPosition(), viewMan.Transform.Inverse(), fenceProps.LineProps, V2DObjectBehaviorFlags.BehaviorFlags7, viewMan.RepresentationFlags);
				viewMan.InsertV2DObject(this, mesh);
			}
		}

		/// <summary>
		/// When the fence leaves a group, the group's z offset relative to its foil is folded into
		/// DistanceToLevel. Grids that do not use files get their default object files back, and a
		/// missing fence object file path is reworked by the prefix handling below. A full rebuild
		/// is then requested.
		/// </summary>
		public override void AfterGroupDissolved()
		{
			BaseFenceProperties fenceProps = FenceProps;
			// Example: a group translation z of 3.5 over a foil plane at 3.0 adds 0.5.
			fenceProps.DistanceToLevel += parentGroup.Transformation.ExtractTranslate().z - parentGroup.Foil.WorkingPlane.PlanePoint.z;
			foreach (List<PathSegment> segmentList in fenceProps.Segments)
			{
				foreach (RailingSegment item in segmentList)
				{
					if (item.Filling.HorizontalGrid.ProfileType != ProfileType.File)
					{
						item.Filling.HorizontalGrid.ObjectFile = item.Filling.HorizontalGrid.DefaultObjectFile;
					}
					if (item.Filling.VerticalGrid.ProfileType != ProfileType.File)
					{
						item.Filling.VerticalGrid.ObjectFile = item.Filling.VerticalGrid.DefaultObjectFile;
					}
					RailingBarGrid railingBarGrid = item.Filling.FillingType switch {
						FillingType.Horizontal => item.Filling.VerticalGrid,
						_ => item.Filling.HorizontalGrid,
					};
					if (railingBarGrid != null && railingBarGrid.ProfileType == ProfileType.File && !File.Exists(railingBarGrid.ObjectFile))
					{
						railingBarGrid.ObjectFile = railingBarGrid.ObjectFile;
					}
					if (fenceProps.UseSegmentObject3D && !File.Exists(fenceProps.ObjFile))
					{
						while (fenceProps.ObjFile.ToLower().StartsWith("objects"))
						{
							if (fenceProps.ObjFile.Length >= 10)
							{
								fenceProps.ObjFile = fenceProps.ObjFile.Remove(0, "objects".Length);
								continue;
							}
							break;
						}
						if (fenceProps.ObjFile.ToLower().StartsWith("objects"))
						{
							fenceProps.ObjFile = fenceProps.ObjFile.Insert(0, "\\*");
						}
					}
				}
			}
			reconstructing = true;
			base.AfterGroupDissolved();
		}

		/// <summary>
		/// EnterSingleSegment opens the dialog limited to the current segment and marks that
		/// segment user-changed on OK; the finally block resets the limit even if the dialog
		/// throws. Other positions edit the current segment length. On success, the new line length
		/// is copied into the segment width and the fence is rebuilt between removing it from and
		/// reinserting it into the views.
		/// </summary>
		public override void OnMeasure3DClicked(MeasurePosition measurePos)
		{
			if (measurePos == MeasurePosition.EnterSingleSegment)
			{
				try
				{
					FenceProps.OnlyCurrentSegment = true;
					if (ShowDialog() == DialogResult.OK)
					{
						FenceProps.CurrentSegment.UserChanged = true;
					}
				}
				finally
				{
					FenceProps.OnlyCurrentSegment = false;
				}
			}
			else if (FenceProps.EditLength(measurePos))
			{
				((RailingSegment)FenceProps.CurrentSegment).Width = FenceProps.CurrentSegment.SegmentLine.Length;
				Document.ViewManRemove(this, false);
				ConstructSolidGeometry();
				Document.ViewManInsert(this, false);
			}
		}

		/// <summary>
		/// Moves the base object, then shifts all fence geometry by the same vector and adds its z
		/// to DistanceToLevel.
		/// </summary>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);
			MoveSegments(translation);
		}

		/// <summary>
		/// Translates Path, each segment line and flattened line, each segmented polyline and
		/// InputPoly by one vector, keeping them aligned. Passing changeHeight false moves the
		/// geometry without touching DistanceToLevel, which ConstructSolids needs when it corrects
		/// the height.
		/// </summary>
		private void MoveSegments(Vector3 translation, bool changeHeight = true)
		{
			BaseFenceProperties fenceProps = FenceProps;
			fenceProps.Path.Translate(translation);
			if (changeHeight)
			{
				fenceProps.DistanceToLevel += translation.z;
			}
			foreach (List<PathSegment> segment in fenceProps.Segments)
			{
				foreach (PathSegment item in segment)
				{
					item.SegmentLine.Translate(translation);
					item.FlattenLine.Translate(translation);
				}
			}
			foreach (Poly3 segmentPoly in fenceProps.SegmentedPath)
			{
				segmentPoly.Translate(translation);
			}
			fenceProps.InputPoly.Translate(translation);
		}

		/// <summary>
		/// Applies the matrix to InputPoly, Path and the segmented polylines before the base
		/// transform.
		/// </summary>
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			FenceProps.InputPoly.Transform(matrix);
			FenceProps.Path.Transform(matrix);
			foreach (Poly3 segmentPoly in FenceProps.SegmentedPath)
			{
				segmentPoly.Transform(matrix);
			}
			base.Transform(matrix, createUndoEntry);
		}

		/// <summary>
		/// Offers an edit-segment task only while a segment is highlighted. Returns whether a task
		/// was added, and false for a null list.
		/// </summary>
		public bool AddCustomTasks(CustomTaskList customTasks)
		{
			if (customTasks == null)
			{
				return false;
			}
			if (IsHighlighted && HighLightNode != null)
			{
				customTasks.Add(new CustomTask(Resources.Strings.strEditSegment, OnEditSegment, Shortcut.None));
				return true;
			}
			return false;
		}

		private void OnEditSegment(object sender, EventArgs e)
		{
			ShowDialog();
		}

		/// <summary>
		/// Reshaping is allowed when any of the add, remove or move point flags is set.
		/// </summary>
		public bool IsModifiableBy(ReshapeModifications modification)
		{
			return FlagSet.AnyFlagsSet(modification, ReshapeModifications.AddRemovePoints | ReshapeModifications.MovePoints);
		}

		public bool AlwaysReshape3D => false;

		/// <summary>
		/// The fence takes the modifications its base allows (single fence members are not
		/// modified on their own).
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			switch (modification)
			{
			default:
				return base.IsMutableBy(modification);
			}
		}

		/// <summary>
		/// Refills InputPoly from Path when it has fewer than two points: the start of each line
		/// plus the end of the last one. For example, lines A-B and B-C give A, B, C.
		/// </summary>
		public IGeo3D GeometricData
		{
			get {
				BaseFenceProperties fenceProps = FenceProps;
				if (fenceProps.InputPoly.PointCount < 2)
				{
					fenceProps.InputPoly.Points.Clear();
					foreach (Line3 item in fenceProps.Path)
					{
						fenceProps.InputPoly.Points.Add(item.p1);
					}
					fenceProps.InputPoly.Points.Add(fenceProps.Path[fenceProps.Path.Count - 1].p2);
				}
				return fenceProps.InputPoly;
			}
		}

		/// <summary>
		/// Returns the plane of a copy of the input polyline, with every point after the first set
		/// to the lowest z. Returns null for fewer than three points.
		/// </summary>
		public Plane ReshapePlane
		{
			get {
				Poly3 poly = new Poly3(FenceProps.InputPoly);
				if (poly.PointCount < 3)
				{
					return null;
				}
				double height = poly[0].z;
				for (int i = 1; i < poly.Points.Count; i++)
				{
					if (poly.Points[i].z < height)
					{
						height = poly.Points[i].z;
					}
				}
				for (int j = 1; j < poly.Points.Count; j++)
				{
					poly.Points[j].z = height;
				}
				return poly.GetPolygonPlane();
			}
		}

		/// <summary>
		/// Reshaping is graphical only, in top view, and is not applied all at once.
		/// </summary>
		public bool IsReshapeableNumeric => false;

		public AllowedReshapeViews AllowedViews => AllowedReshapeViews.Top;

		public bool ResizeAtOnce => false;
	}
}
