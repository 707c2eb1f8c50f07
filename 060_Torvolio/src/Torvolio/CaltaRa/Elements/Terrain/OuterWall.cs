/*
 * Builds an outer wall as 3D solids that follow a terrain surface along the lines stored in the
 * OuterWallProperties Path. ConstructSolidGeometry clears the old geometry and calls
 * ConstructSolids. ConstructSolids turns each path line into a terrain-following polyline, sweeps
 * one wall solid per edge with an optional foundation and top plate, cuts solids where paths meet,
 * and trims each segment's top-view polygon. GetVisualizationObject groups the solids in strides
 * and stamps each group's GUID onto a path segment, and the HighLightNode setter matches on that
 * GUID. Move, Rotate and Reshape keep the segmented path, the top-view polygons and Path
 * consistent with the transformed element.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Measurement;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Geometry;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyVisu.Collections;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.PathConstruction;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	/// This class holds a 3d solid outer wall which had to fit on a given terrain.
	/// </summary>
	/// 
#pragma warning disable CS0693
	[Serializable]
	public class OuterWall : BaseSolidConstructionPath, IReshapeable
	{

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="propsList"></param>
		public OuterWall(Document doc, BasePropertiesCollList propsList)
			: base(doc, propsList)
		{
		}

		/// <summary>
		/// Private Constructor
		/// </summary>
		/// <param name="b"></param>
		OuterWall(OuterWall b)
			: base(b)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		public OuterWall(Document doc, OuterWallProperties outerWallProps)
			: base(doc, null)
		{
		}

		/// <summary>
		/// Deserialization constructor.
		/// </summary>
		protected OuterWall(SerializationInfo info, StreamingContext context)
			: base(info, context) { }

		/// <summary>
		/// Clone the instance.
		/// </summary>
		/// <returns></returns>
		public override object CloneUndo()
		{
			// No new Guid is assigned here, unlike Clone, so the undo snapshot keeps the identity
			// set by the copy constructor.
			return new OuterWall(this);
		}

		/// <summary>
		/// Clone the instance.
		/// </summary>
		/// <returns></returns>
		public override object Clone()
		{
			// A fresh objectGuid is assigned after copying, so the clone is a separate element.
			return new OuterWall(this) { objectGuid = Guid.NewGuid() };
		}

		/// <summary>
		/// Constructs the geometry including all parts of the outer wall.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			// The cached scene graph is dropped first, because its groups are built from the
			// solids list that is rebuilt below.
			DisposeVisualizationObject(false);
			ClearSolidGeometry();

			solidFacePolys.Clear();

			// Passes no path polygon, because ConstructSolids reads Path from OuterWallProps.
			// Passing true lets CreateSegments rebuild the segment data.
			ConstructSolids(null, true);
		}

		/// <summary>
		/// Construct the 3d solids of the outer wall.
		/// </summary>
		protected override void ConstructSolids(CyMath.Collections.Poly3List pathPoly, bool changeSegments)
		{
#pragma warning disable CS0693
			// Adds default properties when none exist, so OuterWallProps is non-null for the rest
			// of the method.
			if (OuterWallProps == null)
			{
				Properties.Add(new OuterWallProperties());
			}

			OuterWallProperties props = OuterWallProps;

			// The segmented path is regenerated only when the user has not edited segments and no
			// reconstruction is running. Otherwise the stored polylines are reused.
			if (!props.UserChanged && !reconstructing)
			{
				props.SegmentedPath.Clear();
			}

			// The terrain's scene node is the surface the segments are fitted to. It is null when
			// the environment has no terrain object.
			SceneNode surfaceSceneNode = AECManager.GetEnvironment(Document).Terrain.TerrainObject?.GetVisualizationObject() as SceneNode;
			Solid pathSolidIntersect3D = null;
			Poly2 pathPolyIntersect = null;
			SolidCollList topSolids = new SolidCollList();

			// With a non-planar top, this solid collects the swept trench pieces. With a planar
			// top it stays null and the trench block below is skipped.
			Solid solidTopSurface = props.TopSurfacePlanar ? null : new Solid();

			// Each Path line adds one polyline, so SegmentedPath[p] lines up with Path[p]. The
			// second loop depends on this.
			for (int p = 0; p < props.Path.Count; p++)
			{
				if (!props.UserChanged && !reconstructing)
				{
					Poly3 pathSegments;
					if (!props.Spline || props.Spline)
					{
						// Builds a polyline along the path line using SegmentLength and the
						// terrain scene node.
						pathSegments = ViewMap3D.CreateSegments(null, props.Path[p], Document, props.SegmentLength, null, true,
							new SceneNodeList { surfaceSceneNode }, true, false, true);
					}
					else
					{
						Vector3List points = new Vector3List()
						{
							new Vector3(props.Path[p].p1),
							new Vector3(props.Path[p].p2)
						};

						pathSegments = new Poly3();
						pathSegments.Points.AddRange(points);
					}

					props.SegmentedPath.Add(pathSegments);

					// Duplicates are removed first. Redundant points are removed only when uneven
					// segments are wanted or segments are off, which gives fewer and longer edges
					// and so fewer wall solids.
					pathSegments.RemoveDuplicates();
					if (props.SegmentsOnlyUneven || !props.WithSegments)
						pathSegments.RemoveUnnecessaryPoints();
				}
			}

			// Segments is later addressed as Segments[p][e] next to the SegmentedPath edges, so it
			// is rebuilt only after the segmented path is final.
			props.CreateSegments(changeSegments, 0);

			Poly3 profile = new Poly3();

			double height = props.Height;
			// The rectangle is Width by Height, centred on the origin. Example: Width 0.3 and
			// Height 2 give x ±0.15 and y ±1, then a lift of 3 in z.
			profile.Points.Add(new Vector3(-props.Width / 2.0, -height / 2.0, 0));
			profile.Points.Add(new Vector3(-props.Width / 2.0, height / 2.0, 0));
			profile.Points.Add(new Vector3(props.Width / 2.0, height / 2.0, 0));
			profile.Points.Add(new Vector3(props.Width / 2.0, -height / 2.0, 0));
			profile.Closed = true;
			profile.Translate(0, 0, height * 1.5);

			if (!props.TopSurfacePlanar)
			{
				// Offset used only to get a second line, so that each edge can define a plane.
				double pathExpand = 0.2;
				foreach (Poly3 pathP in props.SegmentedPath)
				{
					BaseList<Plane> planes = new BaseList<Plane>();
					for (int j = 0; j < pathP.Points.Count - 1; j++)
					{
						Line3 baseLine = new Line3(pathP.Points[j], pathP.Points[j + 1]);
						Line3 parallel = baseLine.CreateParallel(pathExpand);
						// The offset line keeps the edge's heights, so the plane follows the
						// edge's slope but is level across the wall.
						parallel.p1.z = baseLine.p1.z;
						parallel.p2.z = baseLine.p2.z;

						planes.Add(new Plane(baseLine.p1, baseLine.p2, parallel.p2));
					}

					Line3 segLine = new Line3(pathP.FirstPoint, pathP.Points[1]);
					Poly3 path = new Poly3(pathP);
					path.FirstPoint.CopyValuesFrom(segLine.p1);

					Solid topTrench = new Solid();
					// The trench is swept with the per-edge planes, lifted again by 1.5 × height,
					// and merged into the top surface solid.
					topTrench.Sweep(new Poly2(profile), path, planes, -1, -1, -1, -1);
					topTrench.Translate(0, 0, height * 1.5);
					solidTopSurface.Union(topTrench);
				}
			}

			Poly3 retFilter = null,
				  retFilter2 = null;

			for (int p = 0; p < props.Path.Count; p++)
			{
				// The cut polygon produced at the end of the previous path becomes the start cut
				// for this path. The first path has no start cut.
				if (p > 0)
					retFilter = new Poly3(retFilter2);
				else
					retFilter = null;

				Line3List edges = props.SegmentedPath[p].GetEdges();

				for (int e = 0; e < edges.Count; e++)
				{
					Line3 edge = edges[e];

					Solid cutSolidEnd = null;
					Poly2 cutPolyEnd = null;

					#region CUTEND

					// An end cut is built only on the last edge of a path, and only when more
					// segment lists follow.
					if (e == edges.Count - 1 &&
						props.Segments.Count > 1 &&
						props.Path.Count > p &&
						props.Segments.Count != p + 1)
					{
						cutSolidEnd?.Dispose();
						cutSolidEnd = null;

						if (retFilter != null) retFilter = new Poly3(retFilter2);

						// Returns the polygon kept in retFilter2 for the next path's start cut,
						// plus the end-cut outline in cutInfoPoly.
						retFilter2 = GetCutInfoPoly(props, edge, props.Segments[p + 1][0].FlattenLine, out Poly3 cutInfoPoly);

						if (cutInfoPoly != null)
						{
							cutPolyEnd = new Poly2(cutInfoPoly, AxisType.Z);

							// The prism runs from 0.5 below the edge's end height to 0.5 + Height
							// above it. Example: p2.z 10 and Height 2 give z 9.5 to 12.5.
							foreach (Vector3 fvi in cutInfoPoly.Points)
								fvi.z = edge.p2.z - 0.5;

							cutInfoPoly.Winding = WindingRule.CounterClockwise;

							cutSolidEnd = new Solid();
							cutSolidEnd.Sweep(cutInfoPoly, new Vector3(0.0, 0.0, 1.0 + props.Height), 0, 0, 0);
						}
					}
					#endregion CUTEND

					#region CUTSTART
					Solid cutSolidStart = null;
					Poly2 cutPolyStart = null;

					// The start-cut prism is lowered by 10 and swept 20 + Height, so it spans the
					// whole wall. Example: a cut at z 5 with Height 2 spans −5 to 17.
					if (retFilter != null && e == 0 && p > 0)
					{
						cutSolidStart?.Dispose();

						cutSolidStart = new Solid();

						cutPolyStart = new Poly2(retFilter, AxisType.Z);
						retFilter.Translate(0, 0, -10);
						cutSolidStart.Sweep(retFilter, new Vector3(0.0, 0.0, 20 + props.Height), 0, 0, 0);
					}
					#endregion CUTSTART


					Line3 edge2D = new Line3(edge);
					// Both ends are set to the lower end's height. Example: z 3 and 4 become 3 and
					// 3.
					if (edge2D.p1.z < edge2D.p2.z)
						edge2D.p2.z = edge2D.p1.z;
					else
						edge2D.p1.z = edge2D.p2.z;
					// At joints between paths the edge is lengthened by Width, so the neighbouring
					// walls overlap before the cuts trim them.
					if (e == 0 && p > 0)
						edge2D.Extend(props.Width, 0);
					if (e == edges.Count - 1 && p < props.Path.Count - 1)
						edge2D.Extend(0, props.Width);

					// When Height is a minimum and the top is planar, the rise of the edge is
					// added. Example: Height 2 and an edge from z 3 to 4 give height 3, a level
					// top at 6, and at least 2 of wall at each end.
					double topPlus = props.HeightIsMinHeight && props.TopSurfacePlanar ? Util.Abs(edge.p1.z - edge.p2.z) : 0;
					height = props.Height + topPlus;

					Poly3 path = new Poly3();
					path.Points.Add(edge2D.p1);
					path.Points.Add(edge2D.p2);

					Poly3 profile2 = new Poly3();
					profile2.Points.Add(new Vector3(-height / 2.0, -props.Width / 2.0, 0));
					profile2.Points.Add(new Vector3(height / 2.0, -props.Width / 2.0, 0));
					profile2.Points.Add(new Vector3(height / 2.0, props.Width / 2.0, 0));
					profile2.Points.Add(new Vector3(-height / 2.0, props.Width / 2.0, 0));

					#region ORT
					// Vertical quad: the flattened edge at the bottom and a top edge raised by
					// height. With a non-planar top, the top follows the sloped edge.
					profile = new Poly3();
					profile.Points.Add(new Vector3(edge2D.p1));
					profile.Points.Add(new Vector3(edge2D.p2));

					Line3 top = new Line3(props.TopSurfacePlanar ? edge2D : edge);
					top.p1.z += height;
					top.p2.z += height;

					profile.Points.Add(new Vector3(top.p2));
					profile.Points.Add(new Vector3(top.p1));

					profile.Translate(0, -props.Width / 2.0, 0);

					profile.Closed = true;

					profile.Winding = WindingRule.None;

					//Construct Profile rectangle corner points for the triangles.
					Line2 profileLine2 = new Line2(edge);
					// The sweep below always runs along Y. The quad is turned by the edge angle
					// first, and the solid is turned back by the same angle afterwards.
					profile.Rotate(profile.FirstPoint, Vector3.unitZ, profileLine2.Angle);

					//Construct slanted faces.
					Poly3 slantedFace = props.Face.GetPoly3();

					//Construct 3d solid
					Solid solid = new Solid();
					solid.Sweep(profile, new Vector3(0.0, props.Width, 0.0), 0, 0, 0);
					profile.Translate(0, props.Width / 2.0, 0);

					solid.MaterialInfo = OuterWallProps.BaseMaterial;

					solid.Rotate(profile.FirstPoint, Vector3.unitZ, -profileLine2.Angle);
					profile.Rotate(profile.FirstPoint, Vector3.unitZ, -profileLine2.Angle);

					// The quad is re-centred so it can serve as the cross-section for the
					// top-surface sweep further down.
					profile.Translate(-profile.GetCenter());
					profile.Translate(0, -props.Width / 2.0, 0);

					slantedFace.Rotate(slantedFace.FirstPoint, Vector3.unitZ, -profileLine2.Angle);

					// The texture is aligned to the first side of the face polygon after it is
					// turned by the edge angle.
					Matrix34 m = Matrix34.FromTwoPointsInvers(slantedFace.FirstPoint, slantedFace.Points[1]);
					solid.TextureMatrixInverted = m;

					// The edge raised by Height, which is the wall's top line. The sloped top
					// plate is swept along it.
					Line3 rayLine = new Line3(edge);
					rayLine.Translate(0, 0, props.Height);

					if (!props.TopSurfacePlanar)
					{
						// A copy of the top surface is swept along the top line, lengthened by 1
						// at each end.
						Solid solidCut = new Solid(solidTopSurface);
						Line3 line = new Line3(rayLine);
						line.Extend(1, 1);
						Poly3 path2D = new Poly3();
						path2D.Points.Add(line.p1);
						path2D.Points.Add(line.p2);
						solidCut.Sweep(profile, path2D, 0, 0, 0, 0);

						solidCut.MaterialInfo = OuterWallProps.BaseMaterial;

						SolidCollList col = new SolidCollList();
						col.Add(solid);
						col.Add(solidCut);

						solidCut.Dispose();
					}

					// For each edge, solids receives the wall, then the foundation, then the top
					// plate. GetVisualizationObject depends on this order.
					solids.Add(solid);

					Solid foundation = null;
					if (props.WithFoundation)
					{
						Poly3 profile3 = new Poly3();
						profile3.Points.Add(new Vector3(-props.FoundationDepth / 2.0, -props.FoundationWidth / 2.0, 0));
						profile3.Points.Add(new Vector3(props.FoundationDepth / 2.0, -props.FoundationWidth / 2.0, 0));
						profile3.Points.Add(new Vector3(props.FoundationDepth / 2.0, props.FoundationWidth / 2.0, 0));
						profile3.Points.Add(new Vector3(-props.FoundationDepth / 2.0, props.FoundationWidth / 2.0, 0));
						profile3.Closed = true;

						foundation = new Solid();
						// The foundation is swept along the flattened edge.
						foundation.Sweep(profile3, path, 1, 1, 1, 1);
						if (props.Materials?.Count > 0)
						{
							// Uses the second material when there are several, otherwise the
							// first.
							foundation.MaterialInfo = props.Materials.Count > 1 ? props.Materials[1] : props.Materials[0];
						}
						m = Matrix34.FromTwoPointsInvers(profile3.Points[0], profile3.Points[1]);
						foundation.TextureMatrixInverted = m;
						// Lowered by half the depth plus 0.001, so its top sits just under the
						// wall base. Example: depth 0.8 gives a drop of 0.401.
						foundation.Translate(0, 0, -props.FoundationDepth / 2.0 - 0.001);
						solids.Add(foundation);
					}

					Solid topPlate = null;
					if (props.WithTopPlate)
					{
						Poly3 profile3 = new Poly3();
						// The plate spans Width + 2 × (TopPlateHeight + TopPlateThickness/2).
						// Example: 0.3, 0.05 and 0.04 give ±0.22.
						profile3.Points.Add(new Vector3(-props.TopPlateThickness / 2.0, -props.Width / 2.0 - props.TopPlateHeight - props.TopPlateThickness / 2.0, 0));
						profile3.Points.Add(new Vector3(props.TopPlateThickness / 2.0, -props.Width / 2.0 - props.TopPlateHeight - props.TopPlateThickness / 2.0, 0));
						profile3.Points.Add(new Vector3(props.TopPlateThickness / 2.0, props.Width / 2.0 + props.TopPlateHeight + props.TopPlateThickness / 2.0, 0));
						profile3.Points.Add(new Vector3(-props.TopPlateThickness / 2.0, props.Width / 2.0 + props.TopPlateHeight + props.TopPlateThickness / 2.0, 0));
						profile3.Closed = true;

						topPlate = new Solid();

						double overhangBegin = 0;
						double overhangEnd = 0;

						// The end overhang applies only where the next edge, or the next path's
						// start, is at least TopPlateHeight lower, or at the very end of the wall.
						// Example: 4.9 + 0.05 ≤ 5 means an overhang.
						if (e < edges.Count - 1)
						{
							if (edges[e + 1].p1.z + props.TopPlateHeight <= edges[e].p1.z)
								overhangEnd = props.TopPlateOverhang;
						}
						else if (p < props.Path.Count - 1)
						{
							if (props.Path[p + 1].p1.z + props.TopPlateHeight <= edges[e].p1.z)
								overhangEnd = props.TopPlateOverhang;
						}
						else
							overhangEnd = props.TopPlateOverhang;

						// The start overhang uses the mirrored test. For a later path it compares
						// with the previous polyline's second-to-last point, with a tolerance of
						// 0.05.
						if (e > 0)
						{
							if (edges[e - 1].p2.z - props.TopPlateHeight >= edges[e].p2.z)
								overhangBegin = props.TopPlateOverhang;
						}
						else if (p == 0 ||
								 props.SegmentedPath[p - 1].Points[props.SegmentedPath[p - 1].Points.Count - 2].z <= edges[e].p1.z + props.TopPlateHeight + 0.05)
							overhangBegin = props.TopPlateOverhang;

						// A sloped top takes the raised top line. A planar top uses the flattened
						// path and is lifted afterwards.
						if (!props.TopSurfacePlanar)
						{
							path = new Poly3();
							path.Points.Add(rayLine.p1);
							path.Points.Add(rayLine.p2);
						}
						path.Extend(overhangBegin, overhangEnd);

						topPlate.Sweep(profile3, path, 2, 2, 2, 2);
						m = Matrix34.FromTwoPointsInvers(profile3.Points[0], profile3.Points[1]);
						topPlate.TextureMatrixInverted = m;
						topPlate.MaterialInfo = props.TopMaterial;

						if (props.TopSurfacePlanar)
							topPlate.Translate(0, 0, DefaultOpeningExtrudeFaces + height);

						solids.Add(topPlate);

						topSolids.Add(topPlate);
					}


					// Only the last edge of a path that is not the final path is end-cut. The wall
					// and the top plate get copies of the prism, and the foundation gets the prism
					// itself.
					if (e == edges.Count - 1 &&
						p < props.Path.Count - 1 &&
						 cutSolidEnd != null)
					{
						SolidCollList solidsCutEnd = new SolidCollList();
						solidsCutEnd.Add(solid);
						solidsCutEnd.Add(cutSolidEnd);
						solidsCutEnd.Add(topPlate);
						solidsCutEnd.Add(foundation);

						solid.Difference(new Solid(cutSolidEnd));
						topPlate?.Difference(new Solid(cutSolidEnd));
						foundation?.Difference(cutSolidEnd);

						// The top-view width includes the overhang on both sides when a plate is
						// present. Example: 0.3 + 2 × 0.05 = 0.4.
						Poly2 pathPolyE = props.Segments[p][e].GetTopViewPoly(
							props.Width + (props.WithTopPlate ? props.TopPlateOverhang * 2.0 : 0),
							SegmentCutType.End);

						Poly2List clipResEnd = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, pathPolyE, cutPolyEnd);

						// Only the first clip result is kept. If the clip is empty, the old
						// TopViewPoly stays.
						if (clipResEnd?.Count > 0)
							props.Segments[p][e].TopViewPoly = clipResEnd[0];
					}

					// Start-cut counterpart for the first edge of every path after the first.
					if (p > 0 && e == 0 &&
						cutSolidStart != null)
					{
						SolidCollList solidsCutEnd = new SolidCollList();
						solidsCutEnd.Add(solid);
						solidsCutEnd.Add(cutSolidStart);
						solidsCutEnd.Add(topPlate);
						solidsCutEnd.Add(foundation);

						solid.Difference(new Solid(cutSolidStart));
						topPlate?.Difference(new Solid(cutSolidStart));
						foundation?.Difference(cutSolidStart);

						Poly2 pathPolyE = props.Segments[p][e].GetTopViewPoly(
							props.Width + (props.WithTopPlate ? props.TopPlateOverhang * 2.0 : 0),
							SegmentCutType.Start);

						Poly2List clipResEnd = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, pathPolyE, cutPolyStart);

						if (clipResEnd?.Count > 0)
							props.Segments[p][e].TopViewPoly = clipResEnd[0];
					}
					#endregion ORT

				}

				SolidCollList allSolids = new SolidCollList(solids);
			}

			// Dropped again so the next request builds groups from the new solids.
			DisposeVisualizationObject(false);
		}

		#region Transformation
		/// <summary>
		/// move with mouse
		/// </summary>
		/// <param name="translation"></param>
		/// <param name="createUndoEntry"></param>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			OuterWallProperties props = OuterWallProps;
			base.Move(translation, createUndoEntry);

			// The segmented path and the top-view polygons are moved here, and the transformation
			// is re-centred on the path's bounding box.
			props.SegmentedPath.Translate(translation);

			transformation.MoveTo(OuterWallProps.SegmentedPath.GetBBox().GetCenter());

			foreach (BaseList<PathSegment> segList in props.Segments)
				foreach (PathSegment seg in segList)
					seg.TopViewPoly.Translate(new Vector2(translation));
		}


		/// <summary>
		/// rotate with mouse
		/// </summary>
		/// <param name="center"></param>
		/// <param name="axis"></param>
		/// <returns></returns>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			OuterWallProperties props = OuterWallProps;
			base.Rotate(center, axis, angle, createUndoEntry);

			foreach (Poly3 outerWallPath in props.SegmentedPath)
			{
				outerWallPath.Rotate(center, axis, angle);
			}

			// The top-view polygons are turned by −angle about the centre's XY position.
			transformation.Rotate(center, axis, angle);

			foreach (BaseList<PathSegment> segList in props.Segments)
				foreach (PathSegment seg in segList)
					seg.TopViewPoly.Rotate(new Vector2(center), -angle);
		}
		#endregion Transformation

		/// <summary>
		/// Looked up by type. Returns null when no OuterWallProperties entry exists.
		/// </summary>
		public OuterWallProperties OuterWallProps => Properties.GetTypedObject(typeof(OuterWallProperties)) as OuterWallProperties;

		/// <summary>
		/// Returns (and newly creates if neccessary) the visualization 
		/// object of this outer wall.
		/// </summary>
		public override ISceneNode GetVisualizationObject()
		{
			if (visualizationObject == null)
			{
				IsHighlighted = false;

				IGroupNode groupNode = SceneManager.CreateGroupNode();
				groupNode.GUID = ObjectGuid;

				OuterWallProperties owp = OuterWallProps;

				// Stride through solids per edge. Example: with both parts, [i] is the wall, [i+1]
				// the foundation and [i+2] the plate.
				int group = 1;
				if (owp.WithTopPlate)
					group++;
				if (owp.WithFoundation)
					group++;

				List<PathSegment> segments = new List<PathSegment>();
				foreach (BaseList<PathSegment> segmentList in owp.Segments)
				{
					segments.AddRange(segmentList);
				}


				int index = 0;
				for (int i = 0; i < solids.Count; i += group)
				{
					ISceneNode group1 = SceneManager.CreateGroupNode();
					ISceneNode sceneNode = solids[i].VisualizationObject(VisualizationMaterials);

					group1.AddChild(sceneNode);

					// If there are more solid groups than segments, the loop stops, and the group
					// created in this pass is not added.
					if (segments.Count == index)
						break;

					// The HighLightNode setter looks up the segment by this group GUID.
					segments[index].Guid = group1.GUID;

					OuterWallSegment owsegment = (OuterWallSegment)segments[index];

					if (group > 1)
					{
						sceneNode = solids[i + 1].VisualizationObject(VisualizationMaterials);
						// The second solid is the foundation when one exists, otherwise the top
						// plate, matching the order in which solids were added.
						if (owp.WithFoundation)
							owsegment.FoundationGuid = sceneNode.GUID;
						else
							owsegment.TopPlateGuid = sceneNode.GUID;
						group1.AddChild(sceneNode);
					}

					if (group > 2)
					{
						sceneNode = solids[i + 2].VisualizationObject(VisualizationMaterials);
						owsegment.TopPlateGuid = sceneNode.GUID;
						group1.AddChild(sceneNode);
					}

					groupNode.AddChild(group1);
					++index;
				}

				visualizationObject = groupNode;

				groupNode.Selectable = true;
				groupNode.LockDispose = true;
			}

			// Runs on every call, including when the scene graph is cached.
			UpdateVisualizationObject();

			return visualizationObject;
		}

		/// <summary>
		/// Inserts a 2d representation of the outer wall into the drawing.
		/// If a section view is given, the base representation is used.
		/// Otherwise the top view polygons of all segments and the wall path are inserted.
		/// </summary>
		/// <param name="viewMan">The view manager.</param>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			OuterWallProperties props = OuterWallProps;

			if (viewMan is ViewManSection)
			{
				base.Insert2DRep(viewMan);
			}
			else
			{
				foreach (BaseList<PathSegment> segmentList in props.Segments)
					foreach (PathSegment segment in segmentList)
						viewMan.InsertPoly2(this, segment.TopViewPoly, new LineProperties(), props.BaseMaterial.FillStyle, V2DObjectBehaviorFlags.Default);

				// The start point of each path line is followed by the end point of the last line,
				// so N lines give N + 1 points.
				Poly3 outerPath = new Poly3();

				for (int p = 0; p < props.Path.Count; p++)
				{
					outerPath.Points.Add(new Vector3(props.Path[p].p1));
				}
				{
					outerPath.Points.Add(new Vector3(props.Path[props.Path.Count - 1].p2));
				}

				viewMan.InsertPoly3(this, outerPath, props.LineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Default);
			}
		}

		#region IReshapeable
		/// <summary>
		/// Reshpes the complete geometry of a outer wall.
		/// </summary>
		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			base.Reshape(reshapeData, createUndoEntry);

			// When newGeo is not a Poly3, Path is left unchanged. Otherwise each pair of
			// consecutive points becomes a Path line and the geometry is rebuilt.
			Poly3 newGeoPath = reshapeData.newGeo as Poly3;

			if (newGeoPath != null)
			{
				OuterWallProperties props = OuterWallProps;
				props.Path.Clear();

				for (int i = 0; i < newGeoPath.Points.Count - 1; i++)
				{
					props.Path.Add(new Line3(newGeoPath.Points[i], newGeoPath.Points[i + 1]));
				}

				ConstructSolidGeometry();
			}
		}

		public override ISceneNode HighLightNode
		{
			get
			{
				// Segment highlighting exists only when segments are enabled.
				if (!OuterWallProps.WithSegments)
					return null;

				return base.HighLightNode;
			}

			set
			{
				// All existing highlights are cleared first. Assigning the current node leaves it
				// unhighlighted and stored.
				visualizationObject.Highlighted = false;

				if (highLightNode == visualizationObject)
					highLightNode.Highlighted = false;

				if (highLightNode != null)
					highLightNode.Highlighted = false;

				if (highLightNode == value)
					return;

				if (value == null)
				{
					highLightNode = null;
					return;
				}

				// The segment is found from the GUID of the node's parent group, and then the
				// child group with the same GUID is chosen. If none matches, highLightNode is left
				// as it was.
				OuterWallSegment seg = OuterWallProps.FindSegment(value.Parent.GUID) as OuterWallSegment;

				for (int i = 0; i < GetVisualizationObject().ChildCount; i++)
				{
					ISceneNode group = GetVisualizationObject().GetChild(i);

					if (seg != null &&
						group != null &&
						group.GUID == seg.Guid)
					{
						highLightNode = group;
						break;
					}
				}
			}
		}

		/// <summary>
		/// Indicates whether the given modification is allowed while reshaping.
		/// </summary>
		public bool IsModifiableBy(ReshapeModifications modification)
		{
			// Reshaping may only move, insert or delete path points.
			switch (modification)
			{
				case ReshapeModifications.MovePoint:
				case ReshapeModifications.InsertPoint:
				case ReshapeModifications.DeletePoint:
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Indicates wether this reshapeble element always shall be reshaped in 3D.
		/// Always returns false, indicating, that the user can choose.
		/// </summary>
		public bool AlwaysReshape3D => false;

		/// <summary>
		/// Returns the geometric Data of this reshapeable element.
		/// This can be a CyMath.Line, Line3, or a Polygon.
		/// </summary>
		public IGeo3D GeometricData
		{
			get
			{
				OuterWallProperties props = OuterWallProps;

				Poly3 outerPath = new Poly3();

				// Same polyline as the plan view. Reshape turns the edited version back into Path
				// lines.
				for (int p = 0; p < props.Path.Count; p++)
				{
					outerPath.Points.Add(new Vector3(props.Path[p].p1));
				}
				{
					outerPath.Points.Add(new Vector3(props.Path[props.Path.Count - 1].p2));
				}

				return outerPath;
			}
		}

		/// <summary>
		/// Gets the plane where reshaping is performed.
		/// </summary>
		public Plane ReshapePlane { get; }

		/// <summary>
		/// Indicates wether this reshapeble element provides a numeric input dialog.
		/// </summary>
		public bool IsReshapeableNumeric { get; }

		/// <summary>
		/// Returns the allowed views for reshaping this object.
		/// </summary>
		public AllowedReshapeViews AllowedViews { get; }

		/// <summary>
		/// Insert points at once, or miniTake
		/// </summary>
		public bool ResizeAtOnce { get; }
		#endregion IReshapeable

		/// <summary>
		/// Copies the material and texture transform chosen by SolidMaterialIndex when the index is
		/// in range, skipping the measure node, then repeats for every child.
		/// </summary>
		protected override void UpdateSceneNode(ISceneNode sceneNode, Transform3DList texTransformList)
		{
			if (sceneNode == null)
			{
				return;
			}
			if (sceneNode.Material != null)
			{
				if (sceneNode.GUID != Measures.Measure3DObject.MeasureVisuObject?.GUID)
				{
					if (sceneNode.SolidMaterialIndex >= 0 &&
					sceneNode.SolidMaterialIndex < visualizationMaterials.Count)
					{
						sceneNode.Material.CopyFrom(visualizationMaterials[sceneNode.SolidMaterialIndex], false);
					}
					if (texTransformList != null &&
						sceneNode.SolidMaterialIndex >= 0 &&
						sceneNode.SolidMaterialIndex < texTransformList.Count)
					{
						sceneNode.TextureTransform.CopyValuesFrom(texTransformList[sceneNode.SolidMaterialIndex]);
					}
				}
			}

			for (int i = 0; i < sceneNode.ChildCount; i++)
			{
				UpdateSceneNode(sceneNode.GetChild(i), texTransformList);
			}
		}

		public override bool ShowFillPropsInSectionView => true;
	}
#pragma warning restore CS0693
}
