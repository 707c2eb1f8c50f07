/*
 * Places saw cuts on the ends of valley and hip beams where the beam's roof edge meets
 * neighbouring roof edges. It also links roof edges to the beams and NC nodes that represent them.
 * CollectAngleAndValleyRays sorts every roof surface edge into angle and valley ray lists and tags
 * each ray's direction with its surface; the matching, linking and building methods all start from
 * these lists. BuildValleyBoards matches each board to an edge, assigns its NC node, calls
 * PlaceEdgeCuts and then lifts the node by the roof level Z, in that order. Link state is shared
 * through each edge's Info.NcComponent and the beams' Tag and Bough.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
namespace FenviVan.MelvaTix.IxreTia
{
	public partial class RoofStaticalStructure
	{
		/// <summary>
		/// Cuts both ends of the beam's NC node: a cut at the low point against the edges meeting
		/// it there, and a cut at the high point against the edges meeting it there. Returns false
		/// for geometrically manual beams or on any exception, which is logged. Returns true
		/// otherwise, even when no cut was placed.
		/// </summary>
		private bool PlaceEdgeCuts(global::Torvolio.CyRoof.CyRoofEdge roofEdge, global::FenviVan.MelvaTix.Elements.Beams.AECNcNodeElement ncNodeElement)
		{
			try
			{
				// Manual geometry is left exactly as the user set it, so no cut is added.
				if (ncNodeElement.IsManuel(global::FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical))
				{
					return false;
				}
				global::Torvolio.CyNcStruct.NcNode bough = ncNodeElement.Bough;
				// An edge end counts as touching a beam end when it lies closer than this, e.g. a
				// ray end 0.0005 away from lowPoint matches and one 0.002 away does not.
				double tolerance = 0.001;
				global::Torvolio.CyRoof.CyRoofEdgeInfo info = roofEdge.Info;
				_ = info.NeighbourEdge;
				global::Torvolio.CyRoof.CyRoofCreaseBase crease = info.ParentSurface.Crease;
				global::Torvolio.CyRoof.CyRoofCreaseBase crease2 = info.NeighbourSurface.Crease;
				global::Torvolio.CyNcStruct.Lib3D.RayXYZArray edges = crease.GetEdges(true);
				global::Torvolio.CyNcStruct.Lib3D.RayXYZArray edges2 = crease2.GetEdges(true);
				global::Torvolio.CyRoof.CyRoofEdge startEdge1 = null;
				global::Torvolio.CyRoof.CyRoofEdge startEdge2 = null;
				global::Torvolio.CyRoof.CyRoofEdge endEdge1 = null;
				global::Torvolio.CyRoof.CyRoofEdge endEdge2 = null;
				global::Torvolio.CyNcStruct.Lib3D.RayXYZ startRay1 = null;
				global::Torvolio.CyNcStruct.Lib3D.RayXYZ startRay2 = null;
				global::Torvolio.CyNcStruct.Lib3D.RayXYZ endRay1 = null;
				global::Torvolio.CyNcStruct.Lib3D.RayXYZ endRay2 = null;
				global::Torvolio.CyMath.Vector3 lowPoint = null;
				global::Torvolio.CyMath.Vector3 highPoint = null;
				// Without curve points the beam axis is taken straight from the roof edge's two
				// endpoints; otherwise it comes from the node's own geometry below.
				if (crease.CurvePoints == null)
				{
					lowPoint = new global::Torvolio.CyMath.Vector3((global::Torvolio.CyMath.Vector3)roofEdge);
					highPoint = new global::Torvolio.CyMath.Vector3(roofEdge.P2);
				}
				else if (bough.Tag is global::Torvolio.CyNcStruct.Lib3D.RayXYZ)
				{
					// A ray stored on the node gives the axis directly.
					global::Torvolio.CyNcStruct.Lib3D.RayXYZ tagRay = bough.Tag as global::Torvolio.CyNcStruct.Lib3D.RayXYZ;
					lowPoint = new global::Torvolio.CyMath.Vector3(tagRay.Org);
					highPoint = tagRay.End;
				}
				else
				{
					// Otherwise the axis is the ray at mid width and half depth down on a page of
					// the node.
					global::Torvolio.CyNcStruct.Lib3D.NcPage page = new global::Torvolio.CyNcStruct.Lib3D.NcPage(bough, default(global::Torvolio.CyNcStruct.eRefPageTyp));
					global::Torvolio.CyNcStruct.Lib3D.RayXYZ @ray = page.GetRay(0.5 * page.sizeY, -0.5 * page.sizeZ);
					lowPoint = new global::Torvolio.CyMath.Vector3(@ray.Org);
					highPoint = @ray.End;
				}
				// From here on lowPoint is always the lower end, so "start" means low and "end"
				// means high in the searches below.
				if (lowPoint.z > highPoint.z)
				{
					global::Torvolio.CyMath.Vector3 swap = new global::Torvolio.CyMath.Vector3(lowPoint);
					lowPoint = highPoint;
					highPoint = swap;
				}
				// Scans the parent surface's edges for those touching the beam's low or high end
				// and stops once both are found; until then a later match replaces an earlier one.
				foreach (global::Torvolio.CyNcStruct.Lib3D.RayXYZ edgeRay in edges.Rays)
				{
					global::Torvolio.CyMath.Vector3 rayStart = edgeRay.Org;
					global::Torvolio.CyMath.Vector3 rayEnd = edgeRay.Org + edgeRay.Dir;
					bool lowAtStart = lowPoint.GetDistanceTo(rayStart) < tolerance;
					bool lowAtEnd = lowPoint.GetDistanceTo(rayEnd) < tolerance;
					bool highAtStart = highPoint.GetDistanceTo(rayStart) < tolerance;
					bool highAtEnd = highPoint.GetDistanceTo(rayEnd) < tolerance;
					// A ray running from one beam end to the other is the beam's own edge and is
					// not a neighbour.
					if (lowAtStart && highAtEnd || lowAtEnd && highAtStart)
					{
						continue;
					}
					// On curved creases, edges of the same type as the beam's edge are skipped, so
					// only edges of another type can become neighbours.
					if (crease.CurvePoints != null)
					{
						global::Torvolio.CyRoof.CyRoofEdge tagEdge = edgeRay.Tag as global::Torvolio.CyRoof.CyRoofEdge;
						global::Torvolio.CyRoof.CyRoofEdgeInfo tagInfo = tagEdge.Info;
						if (tagInfo.TypeID == info.TypeID)
						{
							continue;
						}
					}
					if (lowAtStart || lowAtEnd)
					{
						startEdge1 = edgeRay.Tag as global::Torvolio.CyRoof.CyRoofEdge;
						startRay1 = edgeRay;
					}
					if (highAtStart || highAtEnd)
					{
						endEdge1 = edgeRay.Tag as global::Torvolio.CyRoof.CyRoofEdge;
						endRay1 = edgeRay;
					}
					if (startEdge1 != null && endEdge1 != null)
					{
						break;
					}
				}
				// Same search on the neighbour surface, without the type filter.
				foreach (global::Torvolio.CyNcStruct.Lib3D.RayXYZ edgeRay in edges2.Rays)
				{
					global::Torvolio.CyMath.Vector3 rayStart = edgeRay.Org;
					global::Torvolio.CyMath.Vector3 rayEnd = edgeRay.Org + edgeRay.Dir;
					bool lowAtStart = lowPoint.GetDistanceTo(rayStart) < tolerance;
					bool lowAtEnd = lowPoint.GetDistanceTo(rayEnd) < tolerance;
					bool highAtStart = highPoint.GetDistanceTo(rayStart) < tolerance;
					bool highAtEnd = highPoint.GetDistanceTo(rayEnd) < tolerance;
					if (lowAtStart && highAtEnd || lowAtEnd && highAtStart)
					{
						continue;
					}
					if (lowAtStart || lowAtEnd)
					{
						startEdge2 = edgeRay.Tag as global::Torvolio.CyRoof.CyRoofEdge;
						startRay2 = edgeRay;
					}
					if (highAtStart || highAtEnd)
					{
						endEdge2 = edgeRay.Tag as global::Torvolio.CyRoof.CyRoofEdge;
						endRay2 = edgeRay;
					}
					if (startEdge2 != null && endEdge2 != null)
					{
						break;
					}
				}
				// Low-end cut, used when at least one surface has an edge touching the low point.
				if (startEdge1 != null || startEdge2 != null)
				{
					global::Torvolio.CyRoof.CyRoofEdge planeEdge1 = null;
					global::Torvolio.CyRoof.CyRoofEdge planeEdge2 = null;
					global::Torvolio.CyNcStruct.Lib3D.RayXYZ planeRay1 = null;
					global::Torvolio.CyNcStruct.Lib3D.RayXYZ planeRay2 = null;
					global::Torvolio.CyMath.Vector3 headDir1 = null;
					global::Torvolio.CyMath.Vector3 secondDir1 = null;
					global::Torvolio.CyMath.Vector3 offset1 = null;
					global::Torvolio.CyMath.Vector3 headDir2 = null;
					global::Torvolio.CyMath.Vector3 secondDir2 = null;
					global::Torvolio.CyMath.Vector3 offset2 = null;
					global::Torvolio.CaltaRa.Elements.Roof.RoofCrease roofCrease1 = crease.CreaseDataReference as global::Torvolio.CaltaRa.Elements.Roof.RoofCrease;
					global::Torvolio.CaltaRa.Elements.Roof.RoofCrease roofCrease2 = crease2.CreaseDataReference as global::Torvolio.CaltaRa.Elements.Roof.RoofCrease;
					// Both creases must supply rafter head plane directions; if either cannot, no
					// low-end cut is placed.
					if (roofCrease1.GetRafterHeadPlaneDirs(out headDir1, out offset1, out secondDir1) && roofCrease2.GetRafterHeadPlaneDirs(out headDir2, out offset2, out secondDir2))
					{
						new global::Torvolio.CyNcStruct.Lib3D.RayXYZ(false, lowPoint, highPoint - lowPoint);
						global::Torvolio.CyMath.PlanePN plane1 = null;
						global::Torvolio.CyMath.PlanePN secondPlane1 = null;
						global::Torvolio.CyMath.PlanePN plane2 = null;
						global::Torvolio.CyMath.PlanePN secondPlane2 = null;
						double displace1 = 0.0;
						if (roofCrease1.Rafter.CutType1 == global::Torvolio.CaltaRa.Elements.Roof.eRafterCutType.HeadSoffitCut)
						{
							displace1 = 0.0;
						}
						double displace2 = 0.0;
						if (roofCrease2.Rafter.CutType1 == global::Torvolio.CaltaRa.Elements.Roof.eRafterCutType.HeadSoffitCut)
						{
							displace2 = 0.0;
						}
						// Type 4 neighbours on the parent side get a vertical plane through the
						// neighbour's start point.
						if (startEdge1 != null && startEdge1.IsTyp(4))
						{
							if (roofEdge.IsTyp(9))
							{
								// Rotating the ray direction by 90 degrees in plan gives a
								// horizontal normal, so the plane is vertical and contains the
								// ray's plan direction, e.g. Dir (3,0,1) gives normal (0,1,0).
								global::Torvolio.CyMath.Vector3 normalizedPlaneNormal = global::Torvolio.CyMath.Vector3.Normalize(new global::Torvolio.CyMath.Vector3(0.0 - startRay1.Dir.y, startRay1.Dir.x, 0.0));
								double dist = 0.0;
								try
								{
									global::Torvolio.CyMath.Vector3 corner = startEdge1.P2;
									// corner ends up as the lower endpoint of startEdge1.
									if (corner.z > ((global::Torvolio.CyMath.Vector3)startEdge1).z)
									{
										corner = startEdge1;
									}
									// Walks from startEdge1 to the type 6 edge at the corner, then
									// across to the type 1 edge of the neighbour surface at the
									// same corner.
									global::Torvolio.CyRoof.CyRoofEdge neighbourEdge = startEdge1.Info.ParentSurface.FindEdge(startEdge1, (ushort)6, corner, 0.0001);
									if (neighbourEdge != null)
									{
										global::Torvolio.CyRoof.CyRoofEdge vergeEdge = neighbourEdge.Info.NeighbourSurface.FindEdge(neighbourEdge, (ushort)1, corner, 0.0001);
										if (vergeEdge != null)
										{
											double visibleLength = roof.RoofProps.DefaultVergeProps.VisibleLength;
											double overhang = vergeEdge.Info.ParentSurface.Crease.Overhang;
											// The plane is pushed out by overhang plus wall
											// thickness only when the overhang is shorter than the
											// default verge's visible length; otherwise, or if any
											// step above throws, dist stays 0.
											if (overhang < visibleLength)
											{
												dist = overhang + vergeEdge.Info.ParentSurface.Crease.ParentSection.WallThickness;
											}
										}
									}
								}
								catch
								{
								}
								// For this case the plane passes through startEdge1's start point
								// rather than the middle of its ray.
								plane1 = new global::Torvolio.CyMath.PlanePN(new global::Torvolio.CyMath.Vector3((global::Torvolio.CyMath.Vector3)startEdge1), normalizedPlaneNormal);
								plane1.InParallelDisplace(dist);
							}
							else
							{
								global::Torvolio.CyMath.Vector3 normalizedPlaneNormal2 = global::Torvolio.CyMath.Vector3.Normalize(new global::Torvolio.CyMath.Vector3(0.0 - startRay1.Dir.y, startRay1.Dir.x, 0.0));
								plane1 = new global::Torvolio.CyMath.PlanePN(new global::Torvolio.CyMath.Vector3((global::Torvolio.CyMath.Vector3)startEdge1), normalizedPlaneNormal2);
								plane1.InParallelDisplace(0.0 - displace1);
							}
						}
						else if (startEdge1 != null && startEdge1.IsTyp(1))
						{
							// A type 1 neighbour is cut by the rafter head plane, anchored at the
							// middle of the neighbour's ray.
							plane1 = new global::Torvolio.CyMath.PlanePN(startRay1.Org + startRay1.Dir * 0.5, headDir1);
							plane1.InParallelDisplace(0.0 - displace1);
							if (secondDir1 != null)
							{
								// The optional second head plane is anchored at the first plane's
								// point shifted by the crease's offset.
								secondPlane1 = new global::Torvolio.CyMath.PlanePN(plane1.Point + offset1, secondDir1);
							}
						}
						else if (startEdge1 != null && (startEdge1.IsTyp(2) || startEdge1.IsTyp(6) || startEdge1.IsTyp(7) || startEdge1.IsTyp(8) || startEdge1.IsTyp(9)))
						{
							// These types are not turned into planes here; they are collected so
							// both sides can be handled together below.
							planeEdge1 = startEdge1;
							planeRay1 = startRay1;
						}
						if (startEdge2 != null && startEdge2.IsTyp(1))
						{
							plane2 = new global::Torvolio.CyMath.PlanePN(startRay2.Org + startRay2.Dir * 0.5, headDir2);
							plane2.InParallelDisplace(0.0 - displace2);
							if (secondDir2 != null)
							{
								secondPlane2 = new global::Torvolio.CyMath.PlanePN(plane2.Point + offset2, secondDir2);
							}
						}
						else if (startEdge2 != null && (startEdge2.IsTyp(2) || startEdge2.IsTyp(6) || startEdge2.IsTyp(7) || startEdge2.IsTyp(8) || startEdge2.IsTyp(9)))
						{
							planeEdge2 = startEdge2;
							planeRay2 = startRay2;
						}
						// Both sides have a collected edge, so the cut is formed from the pair.
						if (planeEdge1 != null && planeEdge2 != null)
						{
							global::Torvolio.CyRoof.CyRoofEdge valleyEdge = null;
							// For a type 8 and type 2 pair, planeRay1 ends up as the type 2 edge's
							// ray in either order, and a single vertical plane through its middle
							// makes the cut.
							if (planeEdge1.IsTyp(8) && planeEdge2.IsTyp(2))
							{
								valleyEdge = planeEdge1;
								planeRay1 = planeRay2;
							}
							if (planeEdge2.IsTyp(8) && planeEdge1.IsTyp(2))
							{
								valleyEdge = planeEdge2;
							}
							if (valleyEdge != null)
							{
								plane1 = new global::Torvolio.CyMath.PlanePN(planeRay1.Org + planeRay1.Dir * 0.5, global::Torvolio.CyMath.Vector3.Normalize(new global::Torvolio.CyMath.Vector3(0.0 - planeRay1.Dir.y, planeRay1.Dir.x, 0.0)));
								global::Torvolio.CyNcStruct.CAM.CncSaws.CNC_PlaceSaw(bough, lowPoint, plane1, null, 0.2, addCut: true);
							}
							else
							{
								// Otherwise each edge contributes a vertical plane, and parallel
								// planes collapse to one.
								GetCutPlanes(false, bough, lowPoint, highPoint, ref planeEdge1, ref planeEdge2, ref planeRay1, ref planeRay2, ref plane1, ref plane2);
								global::Torvolio.CyNcStruct.CAM.CncSaws.CNC_PlaceSaw(bough, lowPoint, plane1, plane2, 0.0, addCut: true);
							}
						}
						else
						{
							if (plane1 != null || plane2 != null)
							{
								// CNC_PlaceSaw is always given the single plane as its first
								// plane, so a lone plane2 is moved into plane1.
								if (plane1 == null)
								{
									plane1 = plane2;
									plane2 = null;
								}
								global::Torvolio.CyNcStruct.CAM.CncSaws.CNC_PlaceSaw(bough, lowPoint, plane1, plane2, 0.0, addCut: true);
							}
							if (secondPlane1 != null || secondPlane2 != null)
							{
								if (secondPlane1 == null)
								{
									secondPlane1 = secondPlane2;
									secondPlane2 = null;
								}
								global::Torvolio.CyNcStruct.CAM.CncSaws.CNC_PlaceSaw(bough, lowPoint, secondPlane1, secondPlane2, 0.0, addCut: true);
							}
						}
					}
				}
				// High-end cut; only neighbours of types 2, 6 or 7 contribute here, so other types
				// at the top end get no cut.
				if (endEdge1 != null || endEdge2 != null)
				{
					global::Torvolio.CyRoof.CyRoofEdge endPlaneEdge1 = null;
					global::Torvolio.CyRoof.CyRoofEdge endPlaneEdge2 = null;
					global::Torvolio.CyNcStruct.Lib3D.RayXYZ endPlaneRay1 = null;
					global::Torvolio.CyNcStruct.Lib3D.RayXYZ endPlaneRay2 = null;
					if (endEdge1 != null && (endEdge1.IsTyp(2) || endEdge1.IsTyp(6) || endEdge1.IsTyp(7)))
					{
						endPlaneEdge1 = endEdge1;
						endPlaneRay1 = endRay1;
					}
					if (endEdge2 != null && (endEdge2.IsTyp(2) || endEdge2.IsTyp(6) || endEdge2.IsTyp(7)))
					{
						endPlaneEdge2 = endEdge2;
						endPlaneRay2 = endRay2;
					}
					global::Torvolio.CyMath.PlanePN endPlane1 = null;
					global::Torvolio.CyMath.PlanePN endPlane2 = null;
					if (endPlaneEdge1 != null && endPlaneEdge2 != null)
					{
						// Two end neighbours: a pair of vertical planes, or a single plane if they
						// are parallel in plan.
						GetCutPlanes(true, bough, lowPoint, highPoint, ref endPlaneEdge1, ref endPlaneEdge2, ref endPlaneRay1, ref endPlaneRay2, ref endPlane1, ref endPlane2);
						global::Torvolio.CyNcStruct.CAM.CncSaws.CNC_PlaceSaw(bough, highPoint, endPlane1, endPlane2, 0.0, addCut: true);
					}
					else if (endPlaneEdge1 != null || endPlaneEdge2 != null)
					{
						// One end neighbour: a single vertical plane through the middle of its
						// ray.
						endPlane2 = null;
						endPlane1 = null;
						if (endPlaneEdge1 != null)
						{
							endPlane1 = new global::Torvolio.CyMath.PlanePN(endPlaneRay1.Org + endPlaneRay1.Dir * 0.5, global::Torvolio.CyMath.Vector3.Normalize(new global::Torvolio.CyMath.Vector3(0.0 - endPlaneRay1.Dir.y, endPlaneRay1.Dir.x, 0.0)));
						}
						if (endPlaneEdge2 != null)
						{
							endPlane2 = new global::Torvolio.CyMath.PlanePN(endPlaneRay2.Org + endPlaneRay2.Dir * 0.5, global::Torvolio.CyMath.Vector3.Normalize(new global::Torvolio.CyMath.Vector3(0.0 - endPlaneRay2.Dir.y, endPlaneRay2.Dir.x, 0.0)));
						}
						if (endPlane1 != null || endPlane2 != null)
						{
							if (endPlane1 == null)
							{
								endPlane1 = endPlane2;
								endPlane2 = null;
							}
						}
						// A lone endPlane2 has been moved into endPlane1 above, so the saw always
						// receives its single plane first.
						global::Torvolio.CyNcStruct.CAM.CncSaws.CNC_PlaceSaw(bough, highPoint, endPlane1, endPlane2, 0.0, addCut: true);
					}
				}
				// Reaching here means no step threw, whether or not any cut was placed.
				return true;
			}
			catch (global::System.Exception ex)
			{
				// Any failure is logged and reported as false, leaving whatever cuts were already
				// added in place.
				global::Torvolio.PrilaZo.Logging.Log(this, ex);
				return false;
			}
		}
		/// <summary>
		/// The two cut planes at one end of a hip or valley beam (the low end, or the high end when
		/// atEnd is set) where it meets two neighbouring edges: each a vertical plane through the
		/// middle of its neighbour's ray. When both neighbours run the same way in plan the V has no
		/// edge, and the first plane alone cuts the end.
		/// </summary>
		private void GetCutPlanes(bool atEnd, global::Torvolio.CyNcStruct.NcNode bough, global::Torvolio.CyMath.Vector3 lowPoint, global::Torvolio.CyMath.Vector3 highPoint, ref global::Torvolio.CyRoof.CyRoofEdge edge1, ref global::Torvolio.CyRoof.CyRoofEdge edge2, ref global::Torvolio.CyNcStruct.Lib3D.RayXYZ ray1, ref global::Torvolio.CyNcStruct.Lib3D.RayXYZ ray2, ref global::Torvolio.CyMath.PlanePN plane1, ref global::Torvolio.CyMath.PlanePN plane2)
		{
			// Each normal is the ray direction turned 90 degrees in plan with z dropped, e.g. Dir
			// (0,2,1) gives (-2,0,0), so both planes are vertical.
			global::Torvolio.CyMath.Vector3 normal1 = new global::Torvolio.CyMath.Vector3(0.0 - ray1.Dir.y, ray1.Dir.x, 0.0);
			global::Torvolio.CyMath.Vector3 normal2 = new global::Torvolio.CyMath.Vector3(0.0 - ray2.Dir.y, ray2.Dir.x, 0.0);
			plane1 = new global::Torvolio.CyMath.PlanePN(ray1.Org + ray1.Dir * 0.5, global::Torvolio.CyMath.Vector3.Normalize(normal1));
			plane2 = new global::Torvolio.CyMath.PlanePN(ray2.Org + ray2.Dir * 0.5, global::Torvolio.CyMath.Vector3.Normalize(normal2));
			// Opposite normals also count as parallel, since their cross product is zero too, e.g.
			// (1,0,0) and (-1,0,0).
			if (global::Torvolio.CyMath.Vector3.CrossProduct(plane1.Normal, plane2.Normal).Length < 1E-06)
			{
				plane2 = null;
			}
		}
		/// <summary>
		/// Returns the roof edge tagged on the best ray from FindRay, or null when no ray
		/// qualifies.
		/// </summary>
		internal global::Torvolio.CyRoof.CyRoofEdge FindRoofEdge(global::Torvolio.CyMath.Geo3D.Line3 l3, global::Torvolio.CyNcStruct.Lib3D.RayXYZArray rayArray, global::Torvolio.CyRoof.CyRoofEdge roofEdgeOut)
		{
			global::Torvolio.CyNcStruct.Lib3D.RayXYZ rayXYZ = FindRay(l3, rayArray, roofEdgeOut);
			if (rayXYZ != null)
			{
				return rayXYZ.Tag as global::Torvolio.CyRoof.CyRoofEdge;
			}
			return null;
		}
		/// <summary>
		/// Same as the overload above, but it also hands back the matched ray; raySearched is left
		/// untouched when nothing matches.
		/// </summary>
		internal global::Torvolio.CyRoof.CyRoofEdge FindRoofEdge(global::Torvolio.CyMath.Geo3D.Line3 l3, global::Torvolio.CyNcStruct.Lib3D.RayXYZArray rayArray, global::Torvolio.CyRoof.CyRoofEdge roofEdgeOut, ref global::Torvolio.CyNcStruct.Lib3D.RayXYZ raySearched)
		{
			global::Torvolio.CyNcStruct.Lib3D.RayXYZ rayXYZ = FindRay(l3, rayArray, roofEdgeOut);
			if (rayXYZ != null)
			{
				raySearched = rayXYZ;
				return rayXYZ.Tag as global::Torvolio.CyRoof.CyRoofEdge;
			}
			return null;
		}
		/// <summary>
		/// Finds the ray that lies close to line l3 and runs within 22.5 degrees of it in either
		/// direction, tightening the distance limit after each accepted match. Rays tagged with
		/// roofEdgeOut are skipped. Returns null when none qualifies or on an exception, which is
		/// logged.
		/// </summary>
		private global::Torvolio.CyNcStruct.Lib3D.RayXYZ FindRay(global::Torvolio.CyMath.Geo3D.Line3 l3, global::Torvolio.CyNcStruct.Lib3D.RayXYZArray rayArray, global::Torvolio.CyRoof.CyRoofEdge roofEdgeOut)
		{
			try
			{
				global::Torvolio.CyNcStruct.Lib3D.RayXYZ rayXYZ = new global::Torvolio.CyNcStruct.Lib3D.RayXYZ(true, l3.p1, l3.p2);
				global::Torvolio.CyMath.Vector3 direction = global::Torvolio.CyMath.Vector3.Normalize(rayXYZ.Dir);
				double searchDistance = rayXYZ.Dir.Length / 4.0;
				double dist = 1E+99;
				global::Torvolio.CyNcStruct.Lib3D.RayXYZ bestRay = null;
				foreach (global::Torvolio.CyNcStruct.Lib3D.RayXYZ candidate in rayArray.Rays)
				{
					// Excludes the ray tagged with roofEdgeOut, which lets a caller search for a
					// second match besides the first.
					if (!((global::Torvolio.CyMath.Vector3)roofEdgeOut != (global::Torvolio.CyMath.Vector3)null) || !((object)roofEdgeOut).Equals(candidate.Tag))
					{
						// Candidates outside the current search distance are dropped; dist
						// receives the measured distance for the accept step below.
						if (!global::Torvolio.CyNcStruct.Lib3D.RayXYZ.LineAboutLine(rayXYZ, candidate, searchDistance, ref dist))
						{
							continue;
						}
						global::Torvolio.CyMath.Vector3 candidateDir = global::Torvolio.CyMath.Vector3.Normalize(candidate.Dir);
						// The absolute cosine makes the test ignore direction, so a reversed ray
						// matches like a forward one.
						double cosine = global::Torvolio.CyMath.Util.Abs(global::Torvolio.CyMath.Vector3.DotProduct(direction, candidateDir));
						if (!(cosine > 0.1))
						{
							continue;
						}
						// Cosines rounded up to just below 1 are set to exactly 1, so ACos returns
						// 0 degrees.
						if (cosine > 0.9999999999)
						{
							cosine = 1.0;
						}
						double angle = global::Torvolio.CyMath.Util.RadiansToDegrees(global::Torvolio.CyMath.Util.ACos(cosine));
						// Accepted candidates tighten searchDistance to their distance, so a later
						// candidate must lie closer to replace one. For example, a ray 12 degrees
						// off at distance 0.3 wins, and later rays must then be nearer than 0.3.
						if (angle < 22.5)
						{
							bestRay = candidate;
							searchDistance = dist;
						}
					}
				}
				return bestRay;
			}
			catch (global::System.Exception ex)
			{
				global::Torvolio.PrilaZo.Logging.Log(this, ex);
				return null;
			}
		}
		/// <summary>
		/// Convenience overload for callers that do not need the matched ray.
		/// </summary>
		private global::Torvolio.CyRoof.CyRoofEdge FindValleyEdge(global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard beam, global::Torvolio.CyMath.Geo3D.Line3 l3, global::Torvolio.CyNcStruct.Lib3D.RayXYZArray rayArray)
		{
			global::Torvolio.CyNcStruct.Lib3D.RayXYZ raySearched = null;
			return FindValleyEdge(beam, l3, rayArray, ref raySearched);
		}
		/// <summary>
		/// Matches a valley board to its roof edge using the board's EdgeCoords. A valley edge can
		/// appear once per adjoining surface, so a second match is searched for; it is preferred
		/// when its surface lies in the same roof section as the board. Exceptions are logged and
		/// return null.
		/// </summary>
		private global::Torvolio.CyRoof.CyRoofEdge FindValleyEdge(global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard beam, global::Torvolio.CyMath.Geo3D.Line3 l3, global::Torvolio.CyNcStruct.Lib3D.RayXYZArray rayArray, ref global::Torvolio.CyNcStruct.Lib3D.RayXYZ raySearched)
		{
			try
			{
				global::Torvolio.CyNcStruct.Lib3D.RayXYZ rayXYZ = FindRay(beam.EdgeCoords, rayArray, null);
				// The second search excludes the edge found first, so it yields a different edge.
				global::Torvolio.CyNcStruct.Lib3D.RayXYZ rayXYZ2 = FindRay(beam.EdgeCoords, rayArray, rayXYZ?.Tag as global::Torvolio.CyRoof.CyRoofEdge);
				global::Torvolio.CyRoof.CyRoofEdge firstEdge = null;
				if (rayXYZ != null && rayXYZ2 != null)
				{
					firstEdge = rayXYZ.Tag as global::Torvolio.CyRoof.CyRoofEdge;
					global::Torvolio.CyRoof.CyRoofEdge result = rayXYZ2.Tag as global::Torvolio.CyRoof.CyRoofEdge;
					global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSection baseRoofSection = beam.FindParent(typeof(global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSection)) as global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSection;
					// Relies on CollectAngleAndValleyRays having tagged each ray's direction with
					// its surface; rays from elsewhere lack that tag.
					global::Torvolio.CaltaRa.Elements.AECElement parent = rayXYZ2.Dir.Tag as global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface;
					global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSection baseRoofSection2 = parent.FindParent(typeof(global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSection)) as global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSection;
					// The surface of the second match and the board are compared by their parent
					// roof sections.
					if (baseRoofSection.Equals(baseRoofSection2))
					{
						raySearched = rayXYZ2;
						return result;
					}
				}
				raySearched = rayXYZ;
				return firstEdge;
			}
			catch (global::System.Exception ex)
			{
				global::Torvolio.PrilaZo.Logging.Log(this, ex);
				return null;
			}
		}
		/// <summary>
		/// Unlinks every edge of every roof surface under the roof from its NC component; surfaces
		/// without geometry are skipped.
		/// </summary>
		internal void ClearEdgeComponents()
		{
			global::Torvolio.CyCore.Collections.BaseObjectCollList baseObjectCollList = ((global::Torvolio.CaltaRa.Elements.AECElement)roof).FindChildren(typeof(global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface), true);
			foreach (global::Torvolio.CyCore.IBaseObject item in baseObjectCollList)
			{
				global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface surface = (global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface)(object)item;
				if (surface.RoofSurface == null)
				{
					continue;
				}
				foreach (global::Torvolio.CyNcStruct.Lib3D.RayXYZ ray in surface.RoofSurface.GetEdges(true).Rays)
				{
					global::Torvolio.CyRoof.CyRoofEdge edge = ray.Tag as global::Torvolio.CyRoof.CyRoofEdge;
					if (!((global::Torvolio.CyMath.Vector3)edge == (global::Torvolio.CyMath.Vector3)null) && edge.Info != null)
					{
						edge.Info.NcComponent = null;
					}
				}
			}
		}
		/// <summary>
		/// Gathers edges of all roof surfaces under the roof: types 6, 7 and 8 go to the angle list
		/// and types 8 and 9 to the valley list, so type 8 edges appear in both. Returns false only
		/// when both lists are empty.
		/// </summary>
		internal bool CollectAngleAndValleyRays(out global::Torvolio.CyNcStruct.Lib3D.RayXYZArray raysAngle, out global::Torvolio.CyNcStruct.Lib3D.RayXYZArray raysValley)
		{
			global::Torvolio.CyCore.Collections.BaseObjectCollList baseObjectCollList = ((global::Torvolio.CaltaRa.Elements.AECElement)roof).FindChildren(typeof(global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface), true);
			raysAngle = new global::Torvolio.CyNcStruct.Lib3D.RayXYZArray();
			raysValley = new global::Torvolio.CyNcStruct.Lib3D.RayXYZArray();
			foreach (global::Torvolio.CyCore.IBaseObject item in baseObjectCollList)
			{
				global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface surface = (global::FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface)(object)item;
				if (surface.RoofSurface == null)
				{
					continue;
				}
				foreach (global::Torvolio.CyNcStruct.Lib3D.RayXYZ ray in surface.RoofSurface.GetEdges(true).Rays)
				{
					global::Torvolio.CyRoof.CyRoofEdge edge = ray.Tag as global::Torvolio.CyRoof.CyRoofEdge;
					if (!((global::Torvolio.CyMath.Vector3)edge == (global::Torvolio.CyMath.Vector3)null) && edge.Info != null)
					{
						global::Torvolio.CyRoof.CyRoofEdgeInfo info = edge.Info;
						// The owning surface is stored on the ray's direction, which
						// FindValleyEdge later reads.
						ray.Dir.Tag = surface;
						int typeID = info.TypeID;
						if (typeID == 6 || typeID == 7 || typeID == 8)
						{
							raysAngle.Rays.Add(ray);
						}
						if (typeID == 9 || typeID == 8)
						{
							raysValley.Rays.Add(ray);
						}
					}
				}
			}
			// For example, 0 angle and 0 valley rays give false, while 0 and 1 give true.
			if (raysAngle.Count + raysValley.Count < 1)
			{
				return false;
			}
			return true;
		}
		/// <summary>
		/// Relinks every angle/valley beam under the roof to the roof edge it lies on. All
		/// collected edges are first cleared, so edges that no beam matches end up with no
		/// component. Errors are logged and stop the pass.
		/// </summary>
		public void AngelAndValleySetReferences()
		{
			try
			{
				global::Torvolio.CyNcStruct.Lib3D.RayXYZArray raysAngle;
				global::Torvolio.CyNcStruct.Lib3D.RayXYZArray raysValley;
				if (!CollectAngleAndValleyRays(out raysAngle, out raysValley))
				{
					return;
				}
				// After this merge raysAngle holds both lists, so beams are matched against all
				// angle and valley rays.
				raysAngle.AddRange(raysValley);
				global::Torvolio.CyCore.Collections.BaseObjectCollList baseObjectCollList = ((global::Torvolio.CaltaRa.Elements.AECElement)roof).FindChildren(typeof(global::FenviVan.MelvaTix.Elements.Beams.BeamAngleValley), true);
				// Clearing before matching ensures an edge keeps no component left over from an
				// earlier link.
				foreach (global::Torvolio.CyNcStruct.Lib3D.RayXYZ ray in raysAngle.Rays)
				{
					global::Torvolio.CyRoof.CyRoofEdge edge = ray.Tag as global::Torvolio.CyRoof.CyRoofEdge;
					if (!((global::Torvolio.CyMath.Vector3)edge == (global::Torvolio.CyMath.Vector3)null))
					{
						global::Torvolio.CyRoof.CyRoofEdgeInfo edgeInfo = edge.Info;
						if (edgeInfo != null)
						{
							edgeInfo.NcComponent = null;
						}
					}
				}
				foreach (global::Torvolio.CyCore.IBaseObject item in baseObjectCollList)
				{
					global::FenviVan.MelvaTix.Elements.Beams.BeamAngleValley beam = (global::FenviVan.MelvaTix.Elements.Beams.BeamAngleValley)(object)item;
					// Beams that match no ray stay unlinked.
					global::Torvolio.CyRoof.CyRoofEdge beamEdge = FindRoofEdge(beam.EdgeCoords, raysAngle, (global::Torvolio.CyRoof.CyRoofEdge)null);
					if (!((global::Torvolio.CyMath.Vector3)beamEdge == (global::Torvolio.CyMath.Vector3)null))
					{
						global::Torvolio.CyRoof.CyRoofEdgeInfo info = beamEdge.Info;
						if (info != null)
						{
							// The beam and the edge point at each other: the beam keeps the edge,
							// and the edge keeps the beam's NC node.
							beam.roofEdgeReference = beamEdge;
							beam.Tag = beamEdge;
							info.NcComponent = beam.Bough;
						}
					}
				}
			}
			catch (global::System.Exception ex)
			{
				global::Torvolio.PrilaZo.Logging.Log(this, ex);
			}
		}
		/// <summary>
		/// Builds only the beams supplied in collBeams: the angle/valley beams first, then the
		/// valley boards. Neither builder gets a collection to add beams to.
		/// </summary>
		internal void BuildAngleAndValleyBeams(global::Torvolio.CyGUI.CyProgressDialog progressDlg, global::Torvolio.CyCore.Collections.BaseObjectCollList collBeams)
		{
			global::Torvolio.CyNcStruct.Lib3D.RayXYZArray raysAngle;
			global::Torvolio.CyNcStruct.Lib3D.RayXYZArray raysValley;
			if (!CollectAngleAndValleyRays(out raysAngle, out raysValley))
			{
				return;
			}
			global::Torvolio.CyCore.Collections.BaseObjectCollList baseObjectCollList = new global::Torvolio.CyCore.Collections.BaseObjectCollList();
			foreach (global::Torvolio.CyCore.IBaseObject item in collBeams)
			{
				global::Torvolio.CaltaRa.Elements.AECElement element = (global::Torvolio.CaltaRa.Elements.AECElement)(object)item;
				if (element is global::FenviVan.MelvaTix.Elements.Beams.BeamAngleValley)
				{
					baseObjectCollList.Add(element);
				}
			}
			// Angle beams are matched against angle rays only.
			Construct_DormerRoofSide(baseObjectCollList, progressDlg, null, null, raysAngle);
			baseObjectCollList = new global::Torvolio.CyCore.Collections.BaseObjectCollList();
			foreach (global::Torvolio.CyCore.IBaseObject item in collBeams)
			{
				global::Torvolio.CaltaRa.Elements.AECElement element = (global::Torvolio.CaltaRa.Elements.AECElement)(object)item;
				if (element is global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard)
				{
					baseObjectCollList.Add(element);
				}
			}
			// Valley boards are matched against valley rays only.
			BuildValleyBoards(baseObjectCollList, progressDlg, null, null, raysValley);
		}
		/// <summary>
		/// Builds all angle/valley beams and valley boards under the roof. When the caller passes
		/// ray arrays, they receive the collected rays, and built boards are added to collBeams.
		/// Errors are logged and end the build.
		/// </summary>
		internal void BuildAngleAndValleyBeams(global::Torvolio.CyGUI.CyProgressDialog progressDlg, global::Torvolio.CyCore.Collections.BaseObjectCollList collBeams, global::Torvolio.CyNcStruct.Lib3D.RayXYZArray rayAngles, global::Torvolio.CyNcStruct.Lib3D.RayXYZArray rayValleys)
		{
			try
			{
				global::Torvolio.CyNcStruct.Lib3D.RayXYZArray raysAngle;
				global::Torvolio.CyNcStruct.Lib3D.RayXYZArray raysValley;
				if (!CollectAngleAndValleyRays(out raysAngle, out raysValley))
				{
					return;
				}
				// Appending here means the caller's arrays also hold any rays they contained
				// before this call.
				if (rayAngles != null)
				{
					rayAngles.AddRange(raysAngle);
				}
				if (rayValleys != null)
				{
					rayValleys.AddRange(raysValley);
				}
				global::Torvolio.CyCore.Collections.BaseObjectCollList baseObjectCollList = ((global::Torvolio.CaltaRa.Elements.AECElement)roof).FindChildren(typeof(global::FenviVan.MelvaTix.Elements.Beams.BeamAngleValley), true);
				if (progressDlg != null)
				{
					progressDlg.OverallText = ResourceHelper.GetString("strRoofStructureProgressAnglerafters");
					// Three progress steps per collected ray, matching the three counting passes
					// in BuildValleyBoards, e.g. 4 angle and 2 valley rays give a maximum of 18.
					progressDlg.OverallMaximum = 3 * (raysAngle.Count + raysValley.Count);
				}
				// Angle beams use the collected angle rays for matching, while the caller's array
				// is passed on as well.
				Construct_DormerRoofSide(baseObjectCollList, progressDlg, collBeams, rayAngles, raysAngle);
				baseObjectCollList = ((global::Torvolio.CaltaRa.Elements.AECElement)roof).FindChildren(typeof(global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard), true);
				BuildValleyBoards(baseObjectCollList, progressDlg, collBeams, rayValleys, raysValley);
			}
			catch (global::System.Exception ex)
			{
				global::Torvolio.PrilaZo.Logging.Log(this, ex);
			}
		}
		/// <summary>
		/// Builds valley boards in four passes that must run in order: match each board to an edge;
		/// assign the NC node and link the edges; place the end cuts; then lift the node by the
		/// roof level and build the solid. Boards that match no edge are marked geometrically
		/// manual and left out of the later passes.
		/// </summary>
		private void BuildValleyBoards(global::Torvolio.CyCore.Collections.BaseObjectCollList coll, global::Torvolio.CyGUI.CyProgressDialog progressDlg, global::Torvolio.CyCore.Collections.BaseObjectCollList collBeams, global::Torvolio.CyNcStruct.Lib3D.RayXYZArray rayArray, global::Torvolio.CyNcStruct.Lib3D.RayXYZArray allRayArray)
		{
			// Reused for every board; each successful match overwrites it before RemoveEaveRafter
			// reads it.
			global::Torvolio.CyNcStruct.Lib3D.RayXYZ raySearched = null;
			global::Torvolio.CyCore.Collections.BaseObjectCollList baseObjectCollList = new global::Torvolio.CyCore.Collections.BaseObjectCollList();
			foreach (global::Torvolio.CyCore.IBaseObject item in coll)
			{
				global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard beam = (global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard)(object)item;
				// allRayArray is the full valley ray list, and the matched ray comes back in
				// raySearched.
				global::Torvolio.CyRoof.CyRoofEdge edge = FindValleyEdge(beam, beam.EdgeCoords, allRayArray, ref raySearched);
				if (!((global::Torvolio.CyMath.Vector3)edge == (global::Torvolio.CyMath.Vector3)null))
				{
					// The matched edge is parked on the first edge point's tag for the next pass.
					beam.EdgeCoords.p1.Tag = edge;
					baseObjectCollList.Add(beam);
					if (collBeams != null)
					{
						collBeams.Add(beam);
					}
					RemoveEaveRafter(rayArray, raySearched, edge);
				}
				else
				{
					// An unmatched board becomes manual, so later rebuilds leave its geometry
					// alone.
					beam.SetManuel(global::FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical);
				}
			}
			// Non-manual boards get a fresh NC node from their edge; boards already manual keep
			// their existing node, which is registered on the edge.
			foreach (global::Torvolio.CyCore.IBaseObject item in baseObjectCollList)
			{
				global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard beam = (global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard)(object)item;
				global::Torvolio.CyRoof.CyRoofEdge edge = beam.EdgeCoords.p1.Tag as global::Torvolio.CyRoof.CyRoofEdge;
				if (!beam.IsManuel(global::FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical))
				{
					global::Torvolio.CyNcStruct.NcNode ncNode = beam.GetNcNode(edge);
					if (ncNode != null)
					{
						beam.Bough = ncNode;
						// Edges linked to this one through the parent surface are pointed at the
						// same node, so they all resolve to this board.
						global::Torvolio.CyMath.Collections.Vector3List linkedPoints = global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard.arr(edge, edge.Info.ParentSurface);
						if (linkedPoints != null)
						{
							for (int index = 0; index < linkedPoints.Count; index++)
							{
								global::Torvolio.CyRoof.CyRoofEdge linkedEdge = (object)linkedPoints[index] as global::Torvolio.CyRoof.CyRoofEdge;
								if ((global::Torvolio.CyMath.Vector3)linkedEdge != (global::Torvolio.CyMath.Vector3)null)
								{
									linkedEdge.Info.NcComponent = ncNode;
								}
							}
						}
						edge.Info.NcComponent = ncNode;
						beam.Tag = edge;
					}
				}
				else
				{
					// A manual board's existing node is registered on its edge, so the edge still
					// resolves to the board.
					beam.Tag = edge;
					edge.Info.NcComponent = beam.Bough;
				}
				if (progressDlg != null)
				{
					progressDlg.OverallValue++;
				}
			}
			// Cuts are placed only for non-manual boards whose tag holds an edge from the pass
			// above.
			foreach (global::Torvolio.CyCore.IBaseObject item in baseObjectCollList)
			{
				global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard beam = (global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard)(object)item;
				global::Torvolio.CyRoof.CyRoofEdge edge = beam.Tag as global::Torvolio.CyRoof.CyRoofEdge;
				if ((global::Torvolio.CyMath.Vector3)edge != (global::Torvolio.CyMath.Vector3)null && !beam.IsManuel(global::FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical))
				{
					PlaceEdgeCuts(edge, beam);
				}
				if (progressDlg != null)
				{
					progressDlg.OverallValue++;
				}
			}
			// Runs after the cut pass, so cuts are computed from the roof edges before the roof
			// level Z is added to the node.
			foreach (global::Torvolio.CyCore.IBaseObject item in baseObjectCollList)
			{
				global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard beam = (global::FenviVan.MelvaTix.Elements.Beams.BeamValleyBoard)(object)item;
				if (!beam.IsManuel(global::FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical))
				{
					// The node's own matrix is combined with a pure Z translation, e.g. a roof
					// level of 2.5 adds (0, 0, 2.5) and leaves x and y unchanged.
					beam.Bough.TransformCoordinates(fnRecursive: true, ((global::Torvolio.CyNcStruct.NcBaseObj)beam.Bough).Matrix * global::Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, roof.GetLevelZ()));
				}
				((global::Torvolio.CyCore.BConstructionalElement)beam).ConstructSolidGeometry();
				if (progressDlg != null)
				{
					progressDlg.OverallValue++;
				}
			}
		}
	}
}
