/*
 * Builds purlin axes for a roof as 3D rays, one section at a time, and adjusts them afterwards.
 * For each crease, rays are made from template purlins: the inferior purlin on the first crease,
 * the crease's own purlins, and ridge purlins along qualifying edges of the last crease. The rays
 * are then clipped against the XY outlines of the crease's roof surfaces into segments bounded by
 * surface edges. Each ray's Tag holds a PurlinAxis with the purlin, crease, matrices and an
 * EdgePair. Other helpers trim rays where they meet other purlins, drop overlapping rays, place
 * saw cuts on NC nodes tagged on ray origins, and find nearby purlin ends. Most methods catch
 * exceptions, log them and return null or false.
 */
using System;

namespace FenviVan.MelvaTix.IxreTia
{
	public partial class RoofStaticalStructure
	{
		/// <summary>
		/// Roof being processed; BuildSectionPurlins uses its level Z in the section matrix and its
		/// ridge purlin material.
		/// </summary>
		protected Torvolio.CaltaRa.Elements.Roof.AECRoofElement roof;

		protected Torvolio.CyCore.Collections.BaseObjectCollList constuctAgainList;

		/// <summary>
		/// Static labels shared by every instance, read from resources by the first constructor
		/// call that finds each one still null.
		/// </summary>
		internal static string JackrafterLabel;

		internal static string JackrafterDoubleLabel;

		internal static string JackrafterValleyLabel;


		/// <summary>
		/// Stores the roof and loads only the labels that are still null, so later instances reuse
		/// the values loaded by the first one.
		/// </summary>
		public RoofStaticalStructure(Torvolio.CaltaRa.Elements.Roof.AECRoofElement roof)
		{
			this.roof = roof;
			if (JackrafterLabel == null)
			{
				JackrafterLabel = ResourceHelper.GetString("strJackrafter");
			}
			if (JackrafterDoubleLabel == null)
			{
				JackrafterDoubleLabel = ResourceHelper.GetString("strJackrafterDouble");
			}
			if (JackrafterValleyLabel == null)
			{
				JackrafterValleyLabel = ResourceHelper.GetString("strJackrafterValley");
			}
		}


		/// <summary>
		/// Returns null for verge creases, which get no purlin. Otherwise it composes the purlin's
		/// axis matrix for the crease with the section matrix. The ray starts at the resulting
		/// origin and runs along the local X vector of the given length, transformed without
		/// normalisation. BuildSectionPurlins passes typ 1 for the inferior purlin and 2 for crease
		/// purlins, with the purlin's list index.
		/// </summary>
		private Torvolio.CyNcStruct.Lib3D.RayXYZ CreatePurlinRay(Torvolio.CyMath.Matrix34 sectionMatrix, double length, int typ, int index, 
			Torvolio.CaltaRa.Elements.Roof.TemplatePurlin purlin, FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease crease)
		{
			if (crease.CreaseProperties.Data.Typ == Torvolio.CaltaRa.Elements.Roof.eCreaseTyp.Verge)
			{
				return null;
			}
			Torvolio.CyMath.Matrix34 axisMatrix = Crease.GetPurAxisMatrix(purlin, crease.CreaseProperties.Data) * sectionMatrix;
			PurlinAxis purlinAxis = new PurlinAxis(typ, axisMatrix, purlin, crease, index);
			return new Torvolio.CyNcStruct.Lib3D.RayXYZ(false, axisMatrix.Origin, axisMatrix.MultNormalNotNormalize(new Torvolio.CyMath.Vector3(length, 0.0, 0.0)), purlinAxis);
		}

		/// <summary>
		/// Builds a purlin along one roof edge shared by a parent and a neighbour surface. It works
		/// in an edge-local frame: origin at the edge start, X along the edge. The result is a ray
		/// parallel to the edge, tagged with a typ 3 PurlinAxis and with its origin moved to the
		/// purlin matrix origin. As a side effect it sets purlin.ParentCrease to the crease data.
		/// Null means the planes did not intersect or the plumb point was not found; exceptions are
		/// logged and also give null.
		/// </summary>
		private Torvolio.CyNcStruct.Lib3D.RayXYZ CreateEdgePurlinRay(Torvolio.CyMath.Matrix34 sectionMatrix, Torvolio.CyRoof.CyRoofEdge edge, Torvolio.CaltaRa.Elements.Roof.TemplatePurlin purlin, FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease crease)
		{
			try
			{
				Crease data;
				Torvolio.CyRoof.CyRoofEdgeInfo info;
				Torvolio.CyRoof.CyRoofSurface parentSurface;
				Torvolio.CyRoof.CyRoofSurface neighbourSurface;
				Torvolio.CyMath.Vector3 edgeStart;
				Torvolio.CyMath.PlanePN plane;
				Torvolio.CyMath.PlanePN plane2;
				PurlinAxis purlinAxis;
				Torvolio.CyMath.Vector3 offset;
				Torvolio.CyNcStruct.Lib3D.RayXYZ rayXYZ;
				Torvolio.CyMath.Vector3 plumbPoint;
				double extension;
				double beginLength;
				double endLength;
				Torvolio.CyRoof.CyRoofEdge nextEdge;
				Torvolio.CyRoof.CyRoofEdge prevEdge;
				Torvolio.CyMath.Matrix34 purlinMatrix;
				Torvolio.CyMath.Matrix34 centerMatrix;
				data = crease.CreaseProperties.Data;
				info = edge.Info;
				parentSurface = info.ParentSurface;
				neighbourSurface = info.NeighbourSurface;
				edgeStart = new Torvolio.CyMath.Vector3(edge);
				Torvolio.CyMath.Matrix34 edgeMatrix = Torvolio.CyMath.Matrix34.FromTwoPoints(edgeStart, new Torvolio.CyMath.Vector3(edge.P2));
				Torvolio.CyMath.Matrix34 inverseEdgeMatrix = Torvolio.CyMath.Matrix34.Invert(edgeMatrix);
				// Both surface planes are moved into the edge frame and lowered by the plumb
				// distance, so their intersection gives the purlin's top line seen in
				// cross-section.
				plane = new Torvolio.CyMath.PlanePN(parentSurface.Points[0], parentSurface.GetPolygonPlane().Normal, null) * inverseEdgeMatrix;
				plane2 = new Torvolio.CyMath.PlanePN(neighbourSurface.Points[0], neighbourSurface.GetPolygonPlane().Normal, null) * inverseEdgeMatrix;
				plane.InParallelDisplace(-purlin.PlumbDis);
				plane2.InParallelDisplace(-purlin.PlumbDis);
				Torvolio.CyNcStruct.Lib3D.RayXYZ interRay = Torvolio.CyNcStruct.Lib3D.RayXYZ.GetInterRay(plane, plane2);
				if (interRay == null)
				{
					return null;
				}
				// Zeroing X keeps the point in the cross-section plane through the edge start, so
				// only the offset across the edge remains.
				interRay.Org.x = 0.0;
				if (purlin.Alignment == Torvolio.CaltaRa.Elements.Roof.ePurlinAlignment.Plumb)
				{
					Torvolio.CyMath.Vector3 plumbOrigin = edgeMatrix.MultNormalNotNormalize(interRay.Org);
					Torvolio.CyMath.PlanePN lowerPlane = new Torvolio.CyMath.PlanePN(new Torvolio.CyMath.Vector3(), plane.Normal);
					Torvolio.CyMath.PlanePN upperPlane = new Torvolio.CyMath.PlanePN(new Torvolio.CyMath.Vector3(0.0, purlin.Size.x, 0.0), plane2.Normal);
					Torvolio.CyNcStruct.Lib3D.RayXYZ interRay2 = Torvolio.CyNcStruct.Lib3D.RayXYZ.GetInterRay(lowerPlane, upperPlane);
					interRay2.Org.x = 0.0;
					offset = new Torvolio.CyMath.Vector3(interRay2.Org);
					if (offset.z < -0.0001)
					{
						offset *= -1.0;
					}
					offset = edgeMatrix.MultNormalNotNormalize(offset);
					rayXYZ = new Torvolio.CyNcStruct.Lib3D.RayXYZ(false, new Torvolio.CyMath.Vector3(edgeStart) - offset + plumbOrigin, new Torvolio.CyMath.Vector3(edge.P2 - edgeStart), null);
				}
				else
				{
					Torvolio.CyMath.PlanePN middlePlane = new Torvolio.CyMath.PlanePN(0.0, 0.5 * purlin.Size.x, 0.0, 0.0, 1.0, 0.0);
					interRay = Torvolio.CyNcStruct.Lib3D.RayXYZ.GetInterRay(plane, middlePlane);
					if (interRay == null)
					{
						return null;
					}
					interRay.Trans(edgeMatrix);
					plumbPoint = interRay.GetPlumbPoint(edgeStart);
					if (plumbPoint == null)
					{
						return null;
					}
					offset = edgeStart - plumbPoint;
					rayXYZ = new Torvolio.CyNcStruct.Lib3D.RayXYZ(false, new Torvolio.CyMath.Vector3(edgeStart) - offset, new Torvolio.CyMath.Vector3(edge.P2 - edgeStart), null);
				}
				// Lengthens the ray by 0.15 at each end whose neighbouring edge has TypeID 6 or 7.
				// Example: a 5.0 edge with both neighbours matching gives Org moved back 0.15 and
				// a Dir of length 5.3.
				extension = 0.15;
				beginLength = 0.0;
				endLength = 0.0;
				prevEdge = edge.PrevEdge;
				nextEdge = edge.NextEdge;
				if (prevEdge != null)
				{
					int typeID = prevEdge.Info.TypeID;
					if (typeID == 6 || typeID == 7)
					{
						beginLength = extension;
					}
				}
				if (nextEdge != null)
				{
					int typeID2 = nextEdge.Info.TypeID;
					if (typeID2 == 6 || typeID2 == 7)
					{
						endLength = extension;
					}
				}
				Torvolio.CyMath.Vector3 direction = Torvolio.CyMath.Vector3.Normalize(rayXYZ.Dir);
				Torvolio.CyMath.Vector3 beginOffset = direction * beginLength;
				Torvolio.CyMath.Vector3 endOffset = direction * endLength;
				rayXYZ.Org -= beginOffset;
				rayXYZ.Dir += beginOffset;
				rayXYZ.Dir += endOffset;
				// purlinMatrix shifts down by the full Size.x in local Y and centerMatrix by half
				// of it. Both are tilted about X by AngleX - π/2 only when AngleX is not near
				// zero, then placed on the ray and lifted by the section origin's Z.
				if (Torvolio.CyMath.Util.Abs(purlin.AngleX) > 1E-05)
				{
					purlinMatrix = Torvolio.CyMath.Matrix34.Translation(0.0, -purlin.Size.x, 0.0) * Torvolio.CyMath.Matrix34.RotationX(purlin.AngleX - (Math.PI / 2.0)) * Torvolio.CyMath.Matrix34.FromTwoPoints(rayXYZ.Org, rayXYZ.End) * Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, sectionMatrix.Origin.z);
					centerMatrix = Torvolio.CyMath.Matrix34.Translation(0.0, (0.0 - purlin.Size.x) / 2.0, 0.0) * Torvolio.CyMath.Matrix34.RotationX(purlin.AngleX - (Math.PI / 2.0)) * Torvolio.CyMath.Matrix34.FromTwoPoints(rayXYZ.Org, rayXYZ.End) * Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, sectionMatrix.Origin.z);
				}
				else
				{
					purlinMatrix = Torvolio.CyMath.Matrix34.Translation(0.0, -purlin.Size.x, 0.0) * Torvolio.CyMath.Matrix34.FromTwoPoints(rayXYZ.Org, rayXYZ.End) * Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, sectionMatrix.Origin.z);
					centerMatrix = Torvolio.CyMath.Matrix34.Translation(0.0, (0.0 - purlin.Size.x) / 2.0, 0.0) * Torvolio.CyMath.Matrix34.FromTwoPoints(rayXYZ.Org, rayXYZ.End) * Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, sectionMatrix.Origin.z);
				}
				purlinAxis = new PurlinAxis(3, purlinMatrix, purlin, crease, centerMatrix);
				purlin.ParentCrease = (Torvolio.CaltaRa.Elements.Roof.RoofCrease)data;
				purlinAxis.IsInsideSurface = true;
				rayXYZ.Org.CopyValuesFrom(purlinMatrix.Origin);
				rayXYZ.Tag = purlinAxis;
				return rayXYZ;
			}
			catch (Exception e)
			{
				Torvolio.PrilaZo.Logging.Log(this, e);
				return null;
			}
		}

		/// <summary>
		/// Returns true as soon as one crease gives the ray two or more edge crossings. The ray's
		/// own crease is tried first; the others are tried only when there is more than one crease.
		/// Because CollectCreaseIntersections clears points on each call, on true points holds the
		/// crossings of the crease that matched. Exceptions yield false.
		/// </summary>
		private bool IsBlockedByCreases(Torvolio.CyNcStruct.Lib3D.RayXYZ ray, Torvolio.CyCore.Collections.BaseObjectCollList surfaces, Torvolio.CyCore.Collections.BaseObjectCollList creases, ref Torvolio.CyMath.Collections.Vector2List points)
		{
			try
			{
				PurlinAxis purlinAxis = ray.Tag as PurlinAxis;
				if (CollectCreaseIntersections(ray, surfaces, ref points, purlinAxis.crease))
				{
					return true;
				}
				if (creases.Count > 1)
				{
					foreach (Torvolio.CyCore.IBaseObject item in creases)
					{
						FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease crease = (FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease)item;
						if (!purlinAxis.crease.Equals(crease) && CollectCreaseIntersections(ray, surfaces, ref points, crease))
						{
							return true;
						}
					}
				}
				return false;
			}
			catch (Exception e)
			{
				Torvolio.PrilaZo.Logging.Log(this, e);
				return false;
			}
		}

		/// <summary>
		/// Intersects the ray, projected to XY, with every polygon edge of the surfaces whose
		/// Parent is the given crease; surfaces without a RoofSurface are skipped. Each hit keeps
		/// its edge as Tag. Returns true when at least two points result, for example a ray
		/// crossing a rectangular surface enters and leaves it.
		/// </summary>
		private bool CollectCreaseIntersections(Torvolio.CyNcStruct.Lib3D.RayXYZ ray, Torvolio.CyCore.Collections.BaseObjectCollList surfaces, ref Torvolio.CyMath.Collections.Vector2List points, FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease crease)
		{
			try
			{
				points.Clear();
				Torvolio.CyNcStruct.Lib3D.RayXYZ ray2D = new Torvolio.CyNcStruct.Lib3D.RayXYZ(ray.Org.x, ray.Org.y, ray.Dir.x, ray.Dir.y);
				double tolerance = 0.0001;
				Torvolio.CyMath.Vector3 intersection = new Torvolio.CyMath.Vector3();
				double lambda = 0.0;
				double lambdaPlumb = 0.0;
				Torvolio.CyMath.Collections.Vector3List intersections = new Torvolio.CyMath.Collections.Vector3List();
				foreach (Torvolio.CyCore.IBaseObject item in surfaces)
				{
					FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface baseRoofSurface = (FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface)item;
					Torvolio.CyRoof.CyRoofSurface roofSurface = baseRoofSurface.RoofSurface;
					if (roofSurface == null || !baseRoofSurface.Parent.Equals(crease))
					{
						continue;
					}
					for (int i = 0; i < roofSurface.PointCount; i++)
					{
						Torvolio.CyRoof.CyRoofEdge edge = roofSurface.GetEdge(i);
						// Wraps to vertex 0 so that the closing edge from the last vertex back to
						// the first is tested too.
						int nextIndex = i + 1;
						if (nextIndex >= roofSurface.PointCount)
						{
							nextIndex = 0;
						}
						Torvolio.CyRoof.CyRoofEdge nextEdge = roofSurface.GetEdge(nextIndex);
						Torvolio.CyNcStruct.Lib3D.RayXYZ edgeRay = new Torvolio.CyNcStruct.Lib3D.RayXYZ(edge.x, edge.y, nextEdge.x - edge.x, nextEdge.y - edge.y);
						intersection = Torvolio.CyNcStruct.Lib3D.RayXYZ.InterSectionTwoRays(edgeRay, ray2D, ref lambda);
						// Lambda is compared with the edge's length, so it is read as a distance
						// along the edge. Hits up to 0.0001 beyond either vertex still count, so a
						// crossing exactly at a corner is not lost.
						if (intersection != null && lambda > 0.0 - tolerance && lambda < edgeRay.Dir.Length + tolerance)
						{
							lambdaPlumb = Torvolio.CyNcStruct.Lib3D.RayXYZ.GetLambdaPlumb(ray2D, intersection);
							// Temporarily stores the position along the purlin ray in z before the
							// list is passed to AxisClipping.fA. Only x, y and the tag are copied
							// into the 2D points afterwards.
							intersection.z = lambdaPlumb;
							intersection.Tag = edge;
							intersections.Add(intersection);
						}
					}
				}
				FenviVan.MelvaTix.GeoTools.AxisClipping.fA(ref intersections);
				foreach (Torvolio.CyMath.Vector3 item2 in intersections)
				{
					points.Add(new Torvolio.CyMath.Vector2(item2.x, item2.y, item2.Tag));
				}
				return points.Count > 1;
			}
			catch (Exception e)
			{
				Torvolio.PrilaZo.Logging.Log(this, e);
				return false;
			}
		}

		/// <summary>
		/// Maps the points in place with the 2D part of the matrix: rows 0 and 1 are the axes and
		/// row 3 is the translation. It then shell-sorts them by ascending x. Gaps halve from count
		/// / 2 down to 1, so 5 points are sorted with gaps 2 and then 1. Tags are swapped
		/// explicitly next to the coordinates so each point keeps its edge. The outputs are always
		/// 0 and count - 1, which makes maxID -1 for an empty list.
		/// </summary>
		private void TransformAndSortPoints(Torvolio.CyMath.Matrix34 matrix, ref Torvolio.CyMath.Collections.Vector2List points, out int minID, out int maxID)
		{
			minID = -1;
			maxID = -1;
			foreach (Torvolio.CyMath.Vector2 item in points)
			{
				Torvolio.CyMath.Vector2 source = new Torvolio.CyMath.Vector2(item);
				item.x = source.x * matrix[0, 0] + source.y * matrix[1, 0] + matrix[3, 0];
				item.y = source.x * matrix[0, 1] + source.y * matrix[1, 1] + matrix[3, 1];
			}
			int count = points.Count;
			int gap = 0;
			int k = 0;
			int j = 0;
			object tag = null;
			Torvolio.CyMath.Vector2 swap = new Torvolio.CyMath.Vector2();
			for (gap = count / 2; gap > 0; gap /= 2)
			{
				for (j = gap; j < count; j++)
				{
					for (k = j - gap; k >= 0 && points[k].x > points[k + gap].x; k -= gap)
					{
						tag = points[k].Tag;
						swap.CopyValuesFrom(points[k]);
						points[k].CopyValuesFrom(points[k + gap]);
						points[k].Tag = points[k + gap].Tag;
						points[k + gap].CopyValuesFrom(swap);
						points[k + gap].Tag = tag;
					}
				}
			}
			minID = 0;
			maxID = count - 1;
		}

		/// <summary>
		/// Lengthens the ray by 0.1 at the chosen end when the edge's TypeID is 6, 7, 8 or 9; other
		/// types and a null edge leave it unchanged. At the begin end, Org moves back and Dir grows
		/// by the same amount so the end point stays fixed. Example: a 4.0 ray extended at both
		/// ends becomes 4.2 long.
		/// </summary>
		private void ExtendRayAtEdge(bool begin, Torvolio.CyRoof.CyRoofEdge edge, Torvolio.CyNcStruct.Lib3D.RayXYZ ray)
		{
			if (edge == null)
			{
				return;
			}
			double extension = 0.0;
			switch (edge.Info.TypeID)
			{
			case 8:
			case 9:
				extension = 0.1;
				break;
			case 6:
			case 7:
				extension = 0.1;
				break;
			}
			if (!(extension > 0.0001))
			{
				return;
			}
			Torvolio.CyMath.Vector3 vector = Torvolio.CyMath.Vector3.Normalize(ray.Dir) * extension;
			if (begin)
			{
				ray.Org -= vector;
				ray.Dir += vector;
			}
			else
			{
				ray.Dir += vector;
			}
		}

		/// <summary>
		/// Any failure, such as a null crease or a reference that is not a RoofCrease, is caught
		/// and gives null.
		/// </summary>
		private Torvolio.CaltaRa.Elements.Roof.RoofSection GetSurfaceSection(Torvolio.CyRoof.CyRoofSurface roofSurf)
		{
			try
			{
				return (roofSurf.Crease.CreaseDataReference as Torvolio.CaltaRa.Elements.Roof.RoofCrease).ParentSection;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// For each ray whose PurlinAxis tag holds an EdgePair, it trims one end to the point where
		/// the ray crosses another purlin, and records that purlin as jointedAxisBegin or
		/// jointedAxisEnd. Joint fields are reset first on every ray. Only the current ray changes;
		/// the other ray is trimmed on its own pass. Length is refreshed after each trim, so later
		/// comparisons use the shortened ray. Returns false if an exception occurs.
		/// </summary>
		private bool TrimJointedPurlins(Torvolio.CyNcStruct.Lib3D.RayXYZArray rays)
		{
			try
			{
				double tolerance = 0.25;
				double heightTolerance = 0.001;
				double lambda = 0.0;
				Torvolio.CyMath.Vector3 intersection = null;
				foreach (Torvolio.CyNcStruct.Lib3D.RayXYZ ray in rays.Rays)
				{
					PurlinAxis purlinAxis = ray.Tag as PurlinAxis;
					purlinAxis.jointedAxisBegin = purlinAxis.jointedAxisEnd = null;
					Torvolio.CyMath.Vector2 size = purlinAxis.purlin.Size;
					double length = ray.Dir.Length;
					foreach (Torvolio.CyNcStruct.Lib3D.RayXYZ ray2 in rays.Rays)
					{
						if (ray.Equals(ray2))
						{
							continue;
						}
						PurlinAxis purlinAxis2 = ray2.Tag as PurlinAxis;
						Torvolio.CyMath.Vector2 size2 = purlinAxis2.purlin.Size;
						// The vertical bands [Org.z - size.y, Org.z] of the two purlins must
						// overlap, allowing heightTolerance. The crossing must also lie within
						// 0.25 of this ray's extent.
						if (ray2.Org.z - size2.y <= ray.Org.z - heightTolerance && ray2.Org.z + heightTolerance >= ray.Org.z - size.y && !((intersection = Torvolio.CyNcStruct.Lib3D.RayXYZ.InterSectionTwoRays(ray, ray2, ref lambda)) == null) && lambda >= 0.0 - tolerance && lambda <= length + tolerance)
						{
							double length2 = ray2.Dir.Length;
							double lambdaPlumb = Torvolio.CyNcStruct.Lib3D.RayXYZ.GetLambdaPlumb(ray2, intersection);
							// The crossing must also lie on the other ray, and not within 0.01 of
							// this ray's end.
							if (lambdaPlumb >= 0.0 - tolerance && lambdaPlumb <= length2 + tolerance && !(Math.Abs(lambda - length) < 0.01))
							{
								double distToBegin = lambda;
								double distToEnd = length - lambda;
								Torvolio.CyMath.Vector3 remaining = null;
								Torvolio.CyRoof.CyRoofEdge cyRoofEdge = null;
								EdgePair edgePair = purlinAxis.tag as EdgePair;
								if (edgePair != null)
								{
									// The longer side is kept. A crossing nearer the begin cuts
									// off the start, and the begin edge decides how much may be
									// cut; otherwise the end is cut and the end edge decides.
									if (distToEnd > distToBegin)
									{
										remaining = ray.End - intersection;
										cyRoofEdge = edgePair.mEdgeOnBegin;
									}
									else
									{
										remaining = intersection - ray.Org;
										cyRoofEdge = edgePair.mEdgeOnEnd;
									}
									double remainingLength = remaining.Length;
									if (!(remainingLength < 0.001))
									{
										// At most 0.25 may be cut by default. For edge TypeID 6, 8
										// or 9 no cut is allowed, unless the other purlin's
										// section equals the section of the surface beyond the
										// edge, in which case any cut is allowed. Example: length
										// 10 with a crossing at 0.2 and no such edge gives cut
										// 0.2, which is within 0.25, so Org moves to the crossing.
										double maxCut = tolerance;
										double cut = length - remainingLength;
										if (cyRoofEdge != null)
										{
											switch (cyRoofEdge.Info.TypeID)
											{
											case 6:
											case 8:
											case 9:
												maxCut = 0.0;
												try
												{
													Torvolio.CaltaRa.Elements.Roof.RoofSection parentSection = purlinAxis2.purlin.ParentCrease.ParentSection;
													Torvolio.CaltaRa.Elements.Roof.RoofSection roofSection = GetSurfaceSection(cyRoofEdge.Info.NeighbourSurface);
													if (parentSection.Equals(roofSection))
													{
														maxCut = 1E+99;
													}
												}
												catch (Exception e)
												{
													Torvolio.PrilaZo.Logging.Log(this, e);
												}
												break;
											}
										}
										if (!(Math.Abs(cut) > maxCut))
										{
											if (distToEnd > distToBegin)
											{
												ray.Org = new Torvolio.CyMath.Vector3(intersection);
												ray.Dir = new Torvolio.CyMath.Vector3(remaining);
												purlinAxis.jointedAxisBegin = ray2;
											}
											else
											{
												ray.Dir = intersection - ray.Org;
												purlinAxis.jointedAxisEnd = ray2;
											}
											length = ray.Dir.Length;
										}
									}
								}
							}
						}
					}
				}
				return true;
			}
			catch (Exception e2)
			{
				Torvolio.PrilaZo.Logging.Log(this, e2);
				return false;
			}
		}

		/// <summary>
		/// Builds and clips all purlin rays of one section and appends them to rays. It returns
		/// false only when the reference edge is shorter than 1e-8. The section matrix is built
		/// from the reference edge's start point, its direction angle and the roof level. Its
		/// inverse later brings clipping hits into the section frame, where they are sorted.
		/// </summary>
		private bool BuildSectionPurlins(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection section, ref Torvolio.CyNcStruct.Lib3D.RayXYZArray rays)
		{
			Torvolio.CyMath.Geo3D.Line3 referenceEdge = section.SectionProperties.Data.ReferenceEdge;
			if (referenceEdge.Length < 1E-08)
			{
				return false;
			}
			Torvolio.CyCore.Collections.BaseObjectCollList surfaces = section.FindChildren(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface), true, typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape));
			double dx = referenceEdge.p2.x - referenceEdge.p1.x;
			double angle = 0.0 - Torvolio.CyMath.Util.Atan2(referenceEdge.p2.y - referenceEdge.p1.y, dx);
			Torvolio.CyMath.Matrix34 sectionMatrix = Torvolio.CyMath.Matrix34.RotationZ(angle) * Torvolio.CyMath.Matrix34.Translation(referenceEdge.p1.x, referenceEdge.p1.y, roof.GetLevelZ());
			Torvolio.CyMath.Matrix34 inverseSectionMatrix = Torvolio.CyMath.Matrix34.Invert(sectionMatrix);
			Section data = section.SectionProperties.Data;
			Torvolio.CyNcStruct.Lib3D.RayXYZArray sectionRays = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
			Torvolio.CyCore.Collections.BaseObjectCollList creases = section.FindChildren(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease), true, typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape));
			for (int i = 0; i < creases.Count; i++)
			{
				FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease crease = creases[i] as FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease;
				// Every crease gets a new ray array, including verges and creases without
				// surfaces, which are then skipped.
				crease.ob = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
				Crease creaseProperties = crease.CreaseProperties.Data;
				if (creaseProperties.IsVerge)
				{
					continue;
				}
				Torvolio.CyCore.Collections.BaseObjectCollList creaseSurfaces = crease.FindChildren(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface), false);
				if (creaseSurfaces.Count < 1)
				{
					continue;
				}
				// Only the crease at index 0 can get the inferior purlin, and only the last crease
				// can get ridge purlins. If either of these creases was skipped above, that purlin
				// is not made. Each template must be marked ToCreate and have both size values
				// above 0.0001.
				if (i == 0)
				{
					Torvolio.CaltaRa.Elements.Roof.TemplatePurlin inferiorPurlin = data.InferiorPurlin;
					if (inferiorPurlin != null && inferiorPurlin.ToCreate && inferiorPurlin.Size.x > 0.0001 && inferiorPurlin.Size.y > 0.0001)
					{
						Torvolio.CyNcStruct.Lib3D.RayXYZ rayXYZ = CreatePurlinRay(sectionMatrix, referenceEdge.Length, 1, 0, inferiorPurlin, crease);
						if (rayXYZ != null)
						{
							crease.ob.Add(rayXYZ);
						}
					}
				}
				if (creaseProperties.Purlins != null)
				{
					for (int j = 0; j < creaseProperties.Purlins.Count; j++)
					{
						Torvolio.CaltaRa.Elements.Roof.TemplatePurlin purlin = creaseProperties.Purlins[j];
						if (purlin.ToCreate && purlin.Size.x > 0.0001 && purlin.Size.y > 0.0001)
						{
							Torvolio.CyNcStruct.Lib3D.RayXYZ rayXYZ2 = CreatePurlinRay(sectionMatrix, referenceEdge.Length, 2, j, purlin, crease);
							if (rayXYZ2 != null)
							{
								crease.ob.Add(rayXYZ2);
							}
						}
					}
				}
				if (i == creases.Count - 1 && data.RidgePurlin != null && data.RidgePurlin.ToCreate && data.RidgePurlin.Size.x > 0.0001 && data.RidgePurlin.Size.y > 0.0001 && creaseProperties.CreaseReference is Torvolio.CyRoof.CyRoofCrease)
				{
					new Torvolio.CaltaRa.Elements.Roof.TemplatePurlinRidge((Torvolio.CaltaRa.Elements.Roof.RoofCrease)creaseProperties, Torvolio.CaltaRa.ResourceHelper.GetString("strRidgePurlin"), data.RidgePurlin.PlumbDis, roof.MatRidgePurlin);
					foreach (Torvolio.CyCore.IBaseObject item in creaseSurfaces)
					{
						Torvolio.CyRoof.CyRoofSurface roofSurface = ((FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface)item).RoofSurface;
						if (roofSurface == null)
						{
							continue;
						}
						for (int k = 0; k < roofSurface.EdgeCount; k++)
						{
							Torvolio.CyRoof.CyRoofEdgeInfo edgeInfo = roofSurface.GetEdgeInfo(k);
							// Ridge purlins are placed only on active edges with TypeID 2 of the
							// last crease's surfaces, one ray per edge.
							if (edgeInfo != null && edgeInfo.IsActive && edgeInfo.TypeID == 2)
							{
								Torvolio.CyNcStruct.Lib3D.RayXYZ rayXYZ3 = CreateEdgePurlinRay(sectionMatrix, roofSurface.GetEdge(k), data.RidgePurlin, crease);
								if (rayXYZ3 != null)
								{
									crease.ob.Add(rayXYZ3);
								}
							}
						}
					}
				}
				sectionRays.AddRange(crease.ob);
			}
			if (surfaces.Count > 0)
			{
				Torvolio.CyNcStruct.Lib3D.RayXYZArray clippedRays = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
				foreach (Torvolio.CyNcStruct.Lib3D.RayXYZ item2 in sectionRays.Rays)
				{
					PurlinAxis purlinAxis = item2.Tag as PurlinAxis;
					// The ray is lengthened by 10 at both ends so that it reaches past the surface
					// outlines before clipping; the crossings found then set its real ends.
					Torvolio.CyMath.Vector3 vector = Torvolio.CyMath.Vector3.Normalize(item2.Dir) * 10.0;
					Torvolio.CyNcStruct.Lib3D.RayXYZ extendedRay = new Torvolio.CyNcStruct.Lib3D.RayXYZ(false, item2.Org - vector, item2.Dir + vector * 2.0, item2.Tag);
					Torvolio.CyMath.Collections.Vector2List points = new Torvolio.CyMath.Collections.Vector2List();
					// Typ 3 rays are moved from their purlin matrix frame into AxisMatrix for the
					// crossing test and moved back afterwards.
					if (purlinAxis.typ == 3)
					{
						Torvolio.CyMath.Matrix34 aMatrix = new Torvolio.CyMath.Matrix34(purlinAxis.matrix);
						aMatrix.Invert();
						extendedRay.Trans(aMatrix);
						extendedRay.Trans(purlinAxis.AxisMatrix);
					}
					if (!IsBlockedByCreases(extendedRay, surfaces, creases, ref points))
					{
						continue;
					}
					if (purlinAxis.typ == 3)
					{
						Torvolio.CyMath.Matrix34 aMatrix2 = new Torvolio.CyMath.Matrix34(purlinAxis.AxisMatrix);
						aMatrix2.Invert();
						extendedRay.Trans(aMatrix2);
						extendedRay.Trans(purlinAxis.matrix);
					}
					// Rays with fewer than two crossings are not put into clippedRays, so they are
					// dropped from the result.
					if (points.Count <= 1)
					{
						continue;
					}
					purlinAxis.IsInsideSurface = true;
					TransformAndSortPoints(inverseSectionMatrix, ref points, out var minID, out var maxID);
					if (minID < 0 || maxID < 0 || points.Count <= 1)
					{
						continue;
					}
					// The first pair of sorted crossings reuses the original ray and its
					// PurlinAxis, but only when both crossings carry an edge. Each later pair
					// (2–3, 4–5, …) becomes a new ray with a copied PurlinAxis, which is also
					// added to the crease's array. With an odd count the last crossing is ignored.
					// Example: crossings at x = 0, 2, 5, 8 give segments 0–2 and 5–8.
					Torvolio.CyRoof.CyRoofEdge cyRoofEdge = points[minID].Tag as Torvolio.CyRoof.CyRoofEdge;
					Torvolio.CyRoof.CyRoofEdge cyRoofEdge2 = points[minID + 1].Tag as Torvolio.CyRoof.CyRoofEdge;
					if (cyRoofEdge != null && cyRoofEdge2 != null)
					{
						Torvolio.CyMath.Vector3 org = sectionMatrix.MultPoint(new Torvolio.CyMath.Vector3(points[minID].x, points[minID].y, extendedRay.Org.z));
						Torvolio.CyMath.Vector3 end = sectionMatrix.MultPoint(new Torvolio.CyMath.Vector3(points[minID + 1].x, points[minID + 1].y, extendedRay.Org.z));
						item2.Org = org;
						item2.Dir = end - org;
						purlinAxis.tag = new EdgePair(cyRoofEdge, cyRoofEdge2);
						ExtendRayAtEdge(begin: true, cyRoofEdge, item2);
						ExtendRayAtEdge(begin: false, cyRoofEdge2, item2);
						clippedRays.Add(item2);
					}
					for (int l = 2; l < points.Count - 1; l += 2)
					{
						Torvolio.CyMath.Vector3 org2 = sectionMatrix.MultPoint(new Torvolio.CyMath.Vector3(points[l].x, points[l].y, extendedRay.Org.z));
						Torvolio.CyMath.Vector3 end2 = sectionMatrix.MultPoint(new Torvolio.CyMath.Vector3(points[l + 1].x, points[l + 1].y, extendedRay.Org.z));
						cyRoofEdge = points[l].Tag as Torvolio.CyRoof.CyRoofEdge;
						cyRoofEdge2 = points[l + 1].Tag as Torvolio.CyRoof.CyRoofEdge;
						PurlinAxis segmentAxis = new PurlinAxis(purlinAxis);
						segmentAxis.tag = new EdgePair(cyRoofEdge, cyRoofEdge2);
						Torvolio.CyNcStruct.Lib3D.RayXYZ segmentRay = new Torvolio.CyNcStruct.Lib3D.RayXYZ(true, org2, end2, segmentAxis);
						ExtendRayAtEdge(begin: true, cyRoofEdge, segmentRay);
						ExtendRayAtEdge(begin: false, cyRoofEdge2, segmentRay);
						clippedRays.Add(segmentRay);
						if (purlinAxis.crease != null)
						{
							purlinAxis.crease.ob.Add(segmentRay);
						}
					}
				}
				rays.AddRange(clippedRays);
			}
			return true;
		}

		/// <summary>
		/// Compares every pair i &lt; j with LineAboutLine at tolerance 0.001 and collects the
		/// later ray j. It removes them only after both loops, so the indices stay valid during the
		/// scan. Example: three overlapping rays A, B, C keep only A.
		/// </summary>
		private void RemoveOverlappingRays(Torvolio.CyNcStruct.Lib3D.RayXYZArray rays)
		{
			double lambda = 0.0;
			Torvolio.CyNcStruct.Lib3D.RayXYZArray overlapping = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
			for (int i = 0; i < rays.Rays.Count; i++)
			{
				Torvolio.CyNcStruct.Lib3D.RayXYZ ray = rays.Item(i);
				for (int j = i + 1; j < rays.Rays.Count; j++)
				{
					if (Torvolio.CyNcStruct.Lib3D.RayXYZ.LineAboutLine(ray, rays.Item(j), 0.001, ref lambda))
					{
						overlapping.Add(rays.Item(j));
					}
				}
			}
			if (overlapping.Count <= 0)
			{
				return;
			}
			foreach (Torvolio.CyNcStruct.Lib3D.RayXYZ ray2 in overlapping.Rays)
			{
				rays.Rays.Remove(ray2);
			}
		}

		/// <summary>
		/// Both ray1's and ray2ForPlane's origins must carry NcNode tags; otherwise nothing
		/// happens. The cut plane is the XY plane at 0 of ray2's node page of the given type. The
		/// saw is aimed at a point one ray length beyond ray1's start for side 0, or beyond its end
		/// for any other side. cutted is only ever set to true, so it can collect results over
		/// several calls.
		/// </summary>
		private void PlaceSawOnPage(Torvolio.CyNcStruct.eRefPageTyp refPageTyp, Torvolio.CyNcStruct.Lib3D.RayXYZ ray1, int sideId, Torvolio.CyNcStruct.Lib3D.RayXYZ ray2ForPlane, ref bool cutted)
		{
			try
			{
				Torvolio.CyNcStruct.NcNode ncNode = ray1.Org.Tag as Torvolio.CyNcStruct.NcNode;
				Torvolio.CyNcStruct.NcNode ncNode2 = ray2ForPlane.Org.Tag as Torvolio.CyNcStruct.NcNode;
				if (ncNode == null || ncNode2 == null)
				{
					return;
				}
				Torvolio.CyMath.PlanePN pagePlane = new Torvolio.CyNcStruct.CAM.NcPage(ncNode2, refPageTyp, false).GetPlaneXY(0.0);
				Torvolio.CyMath.Vector3 vector = null;
				vector = ((sideId != 0) ? (ray1.End + ray1.Dir) : (ray1.Org - ray1.Dir));
				if (Torvolio.CyNcStruct.CAM.CncSaws.CNC_PlaceSaw(ncNode, vector, pagePlane, null, 0.0, false) != null)
				{
					cutted = true;
				}
			}
			catch (Exception e)
			{
				Torvolio.PrilaZo.Logging.Log(this, e);
			}
		}

		/// <summary>
		/// Cuts ray1's node with a vertical plane through the edge start whose normal is the edge
		/// direction turned 90° in XY. Example: an edge along (1,0,0) gives normal (0,1,0). An edge
		/// with no XY extent gives a near-zero normal and is skipped. No saw is placed if any
		/// client node already has a cut on the opposite side; side 1 checks side 0 and any other
		/// value checks side 1.
		/// </summary>
		private void PlaceSawAlongEdge(Torvolio.CyNcStruct.Lib3D.RayXYZ ray1, int sideId, Torvolio.CyRoof.CyRoofEdge baseEdge, ref bool cutted)
		{
			try
			{
				Torvolio.CyNcStruct.NcNode ncNode = ray1.Org.Tag as Torvolio.CyNcStruct.NcNode;
				if (ncNode == null)
				{
					return;
				}
				Torvolio.CyMath.Vector3 vector = Torvolio.CyMath.Vector3.Normalize(baseEdge.P2 - baseEdge);
				Torvolio.CyMath.Vector3 vector2 = new Torvolio.CyMath.Vector3(0.0 - vector.y, vector.x, 0.0);
				if (!(vector2.Length < 1E-05))
				{
					Torvolio.CyMath.PlanePN edgePlane = new Torvolio.CyMath.PlanePN(((Torvolio.CyMath.Vector3)baseEdge).Clone() as Torvolio.CyMath.Vector3, Torvolio.CyMath.Vector3.Normalize(vector2));
					Torvolio.CyMath.Vector3 val = null;
					if (sideId == 0)
					{
						val = ray1.Org - ray1.Dir;
					}
					else
					{
						val = ray1.End + ray1.Dir;
					}
					int otherSide = 1;
					if (sideId == 1)
					{
						otherSide = 0;
					}
					foreach (Torvolio.CyNcStruct.NcNode client in ncNode.Clients)
					{
						if (client.CNC_IsCutNode(otherSide))
						{
							return;
						}
					}
					if (Torvolio.CyNcStruct.CAM.CncSaws.CNC_PlaceSaw(ncNode, val, edgePlane, null, 0.0, false) != null)
					{
						cutted = true;
					}
				}
			}
			catch (Exception e)
			{
				Torvolio.PrilaZo.Logging.Log(this, e);
			}
		}

		/// <summary>
		/// Returns the first other ray in the same height band, checked as in TrimJointedPurlins,
		/// whose start or end lies near checkPoint in XY. viga 1 checks only Org, viga 2 only End,
		/// and other values check both. umbral is compared with the squared distance, so 0.01
		/// matches points within 0.1. Returns null when nothing matches.
		/// </summary>
		private Torvolio.CyNcStruct.Lib3D.RayXYZ FindNearbyPurlin(int viga, double umbral, Torvolio.CyMath.Vector3 checkPoint, Torvolio.CyNcStruct.Lib3D.RayXYZ ray, Torvolio.CyNcStruct.Lib3D.RayXYZArray rays)
		{
			double tolerance = 0.001;
			Torvolio.CyMath.Vector3 vector = null;
			Torvolio.CyMath.Vector2 limits = (ray.Tag as PurlinAxis).purlin.Size;
			foreach (Torvolio.CyNcStruct.Lib3D.RayXYZ item in rays.Rays)
			{
				if (ray.Equals(item))
				{
					continue;
				}
				Torvolio.CyMath.Vector2 size = (item.Tag as PurlinAxis).purlin.Size;
				if (item.Org.z - size.y <= ray.Org.z - tolerance && item.Org.z + tolerance >= ray.Org.z - limits.y)
				{
					for (int i = 0; i < 2; i++)
					{
						if (i == 0 && viga == 2)
						{
							continue;
						}
						if (i == 1 && viga == 1)
						{
							continue;
						}
						vector = ((i != 0) ? item.End : item.Org);
						double dx = checkPoint.x - vector.x;
						double dy = checkPoint.y - vector.y;
						if (Math.Abs(dx * dx + dy * dy) < umbral)
						{
							return item;
						}
					}
				}
			}
			return null;
		}
	}
}
