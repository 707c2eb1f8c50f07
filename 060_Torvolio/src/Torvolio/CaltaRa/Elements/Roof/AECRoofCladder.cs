/*
 * Builds a roof element's cladding as solids and places its metal trim (gutters, ridge tiles,
 * verge tiles and valley flashings) as NC nodes. Each cladding solid is grown from a top cladding
 * polygon down to a matched bottom polygon, or down to a copy lowered by the vertical thickness.
 * Window and panel openings are then subtracted; swept creases are built as a clipped sweep
 * instead. CreateMetalParts walks the edges of each top polygon and acts on each edge's type id,
 * collecting gutter and valley rays. A ray's Tag first holds its roof edge and, once a node is
 * placed, the node, whose own Tag points back to the edge; gutter trimming must run before
 * placement and gutter cuts after it. Results are read back through CladdingSolids and MetalTree.
 */
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using System;

namespace Torvolio.CaltaRa.Elements.Roof
{
	internal class AECRoofCladder
	{

		/// <summary>
		/// Source of roof geometry, cladding properties and material ids, and owner of the shared
		/// solid lists that results are appended to.
		/// </summary>
		AECRoofElement roofElement;

		/// <summary>
		/// Half the gutter diameter; TrimGutterRay and PlaceGutterCuts only join gutters across a
		/// height step smaller than this.
		/// </summary>
		double gutterRadius;

		/// <summary>
		/// Solids made for the cladding; a new list is started on each CreateCladdingSolids call
		/// and it is null before the first.
		/// </summary>
		SolidCollList claddingSolids;

		/// <summary>
		/// Tree of valley flashing metal nodes; CreateMetalParts starts it empty and
		/// ProcessValleyFlashings replaces it with the tree it fills.
		/// </summary>
		NcTree metalTree;

		static int valleyJoinCount;

		public AECRoofCladder(AECRoofElement element)
		{
			roofElement = element;
			// Computed once here, so a later change of GutterDiameter in the properties is not
			// seen by this instance.
			gutterRadius = 0.5 * roofElement.RoofProps.CladdingProps.GutterDiameter;
		}

		/// <summary>
		/// Returns the index i of the first edge of surface (point i to point i+1, wrapping to 0)
		/// for which RayXYZ.LineAboutLine accepts some edge of other at tolerance 0.0005, or -1 if
		/// none does. Edges of either polygon shorter than 0.001 are skipped, so repeated points
		/// cannot produce a match.
		/// </summary>
		private int FindCommonEdge(CyRoofSurface surface, CyRoofSurface other)
		{
			int count = ((Poly3)surface).Points.Count;
			double minLength = 0.001;
			// Edges of other are gathered once so each edge of surface is compared against all of
			// them.
			RayXYZArray edgeRays = new RayXYZArray();
			int otherCount = ((Poly3)other).Points.Count;
			for (int i = 0; i < otherCount; i++) {
				int next = i + 1;
				if (next >= otherCount) {
					next = 0;
				}
				RayXYZ edgeRay = new RayXYZ(true, ((Poly3)other).Points[i], ((Poly3)other).Points[next]);
				if (edgeRay.Dir.Length > minLength) {
					edgeRays.Add(edgeRay);
				}
			}
			// Passed by reference into every LineAboutLine call, so one variable is shared by all
			// comparisons.
			double distance = 1e+99;
			for (int i = 0; i < count; i++) {
				int next = i + 1;
				if (next >= count) {
					next = 0;
				}
				RayXYZ edgeRay = new RayXYZ(true, ((Poly3)surface).Points[i], ((Poly3)surface).Points[next]);
				if (edgeRay.Dir.Length > minLength) {
					foreach (RayXYZ candidate in edgeRays.Rays) {
						if (RayXYZ.LineAboutLine(edgeRay, candidate, 0.0005, ref distance)) {
							return i;
						}
					}
				}
			}
			return -1;
		}

		/// <summary>
		/// Finds the bottom cladding polygon that pairs with surface point for point, or returns
		/// null when none passes the checks. The result is a copy of the bottom points in the same
		/// order and winding as surface, so point i of the result lies under point i of surface.
		/// Callers build side quads from that pairing and reverse the copy before using it as a
		/// face. Exceptions are logged and give null.
		/// </summary>
		private Poly3 GetBottomSurface(RoofCrease crease, double thickness, CyRoofSurface surface)
		{
			Poly3 result;
			try {
				CyRoofSurface bottomCopy = null;
				CyRoofSurface bottom = null;
				Poly3List bottomSurfaces = crease.GetSurfaces(roofElement.RoofCladdingBottom);
				// A crease with a single bottom polygon is used directly; for a rung surface the
				// rung at the same RungIndex is taken, and null is returned if the bottom has too
				// few rungs.
				if (bottomSurfaces.Count == 1) {
					if (!surface.IsRung) {
						bottom = (bottomSurfaces[0] as CyRoofSurface);
					}
					else {
						bottom = (bottomSurfaces[0] as CyRoofSurface);
						if (surface.RungIndex >= bottom.Rungs.Count) {
							return null;
						}
						bottom = (bottom.Rungs[surface.RungIndex] as CyRoofSurface);
					}
					// Unequal point counts would break the pairing by index, so no bottom is used.
					if (((Poly3)bottom).Points.Count != ((Poly3)surface).Points.Count) {
						return null;
					}
				}
				else {
					// With several bottom polygons, surface is lowered by thickness, and the first
					// candidate with the same point count that shares an edge with the lowered
					// copy is chosen.
					CyRoofSurface lowered = new CyRoofSurface();
					((Poly3)lowered).CopyValuesFrom(surface);
					((Poly3)lowered).Translate(0.0, 0.0, 0.0 - thickness);
					foreach (Poly3 item in bottomSurfaces) {
						CyRoofSurface candidate = (CyRoofSurface)item;
						if (((Poly3)candidate).Points.Count == ((Poly3)lowered).Points.Count && FindCommonEdge(lowered, candidate) >= 0) {
							bottom = candidate;
							break;
						}
					}
				}
				// Swept creases get the matched bottom as is, possibly null; their solid is built
				// from crease curve points, not by pairing points.
				if (surface.Crease.SweepVector != null) {
					return bottom;
				}
				// The checks and copying below only run when the point counts agree; any other
				// case yields null.
				if (bottom != null && ((Poly3)bottom).PointCount == ((Poly3)surface).PointCount) {
					CyRoofSurface loweredSurface = new CyRoofSurface();
					((Poly3)loweredSurface).CopyValuesFrom(surface);
					((Poly3)loweredSurface).Translate(0.0, 0.0, 0.0 - thickness);
					double tolerance = 1E-05;
					// Rung bottoms may differ in edge direction by up to 0.1 in the dot product;
					// others only by 1e-5.
					if (bottom.IsRung) {
						tolerance = 0.1;
					}
					// The lowered top must share an edge with the bottom; the single-bottom path
					// reaches this check without having been tested for it.
					if (FindCommonEdge(loweredSurface, bottom) < 0) {
						return null;
					}
					bottomCopy = new CyRoofSurface();
					int pointCount = ((Poly3)surface).PointCount;
					for (int i = 0; i < pointCount; i++) {
						int next = i + 1;
						if (next >= pointCount) {
							next = 0;
						}
						Vector3 topEdge = ((Poly3)surface).Points[next] - ((Poly3)surface).Points[i];
						Vector3 bottomEdge = ((Poly3)bottom).Points[next] - ((Poly3)bottom).Points[i];
						// Edge i of the bottom must point the same way as edge i of the top. Unit
						// directions with dot 0.99 differ by 0.01 and are rejected unless the
						// bottom is a rung; an opposite winding gives dot -1, a difference of 2,
						// and always fails.
						if (Math.Abs(Vector3.DotProduct(topEdge.Normalized(), bottomEdge.Normalized()) - 1.0) > tolerance) {
							return null;
						}
						((Poly3)bottomCopy).Points.Add(new Vector3(((Poly3)bottom).Points[i]));
					}
					return bottomCopy;
				}
				return null;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				result = null;
			}
			return result;
		}

		/// <summary>
		/// Returns the element's cladding material; the crease is not consulted.
		/// </summary>
		private int GetMaterialId(RoofCrease crease)
		{
			return roofElement.matCladding;
		}

		/// <summary>
		/// Turns a polygon into textured vertices, using its own plane normal as each vertex
		/// normal. The texture matrix lays the plane flat so that its x and y become texture
		/// coordinates. A sloped plane is rotated by its azimuth about Z and then by its tilt about
		/// X. A horizontal plane is only moved so that its first point sits at the origin, and is
		/// flipped about X when it faces down.
		/// </summary>
		private VertexPoly3 ToVertexPoly(Poly3 polygon)
		{
			Matrix34 textureMatrix = new Matrix34();
			Vector3 normal = polygon.GetPolygonPlane().Normal;
			Vector3 origin = polygon.Points[0];
			double horizontal = Math.Sqrt(normal.x * normal.x + normal.y * normal.y);
			if (horizontal > 1E-12) {
				// Example: normal (0,-0.6,0.8) gives horizontal 0.6, tilt atan2(0.8,0.6)-π/2 ≈
				// -0.644 and azimuth atan2(-0.6,0)-π/2 = -π. This branch applies no translation,
				// so texture coordinates of sloped faces are not relative to the first point.
				double tilt = Math.Atan2(normal.z, horizontal) - Math.PI / 2.0;
				double azimuth = Math.Atan2(normal.y, normal.x) - Math.PI / 2.0;
				double tiltSin = Math.Sin(tilt);
				double tiltCos = Math.Cos(tilt);
				double azimuthSin = Math.Sin(azimuth);
				Matrix34 rotation = Matrix34.RotationZ(Math.Cos(azimuth), azimuthSin);
				textureMatrix *= rotation;
				rotation = Matrix34.RotationX(tiltCos, tiltSin);
				textureMatrix *= rotation;
			}
			else {
				textureMatrix = Matrix34.Translation(0.0 - origin.x, 0.0 - origin.y, 0.0 - origin.z);
				if (normal.z < -1E-12) {
					Matrix34 rotation = Matrix34.RotationX(-1.0, 0.0);
					textureMatrix *= rotation;
				}
			}
			// Faces whose normal points towards negative y get an extra half turn about Z; this
			// applies after either branch.
			if (normal.y < -1E-12) {
				Matrix34 rotation = Matrix34.RotationZ(-1.0, 0.0);
				textureMatrix *= rotation;
			}
			VertexPoly3 vertexPoly = new VertexPoly3();
			foreach (Vector3 point in polygon.Points) {
				Vector3 texturePoint = textureMatrix.MultPoint(point);
				vertexPoly.Points.Add(new Vertex3(point.x, point.y, point.z, texturePoint.x, texturePoint.y, normal.x, normal.y, normal.z));
			}
			return vertexPoly;
		}

		/// <summary>
		/// Same vertex building with a normal and texture matrix chosen by the caller, so the top
		/// and bottom faces of one cladding piece share the crease frame for texturing.
		/// </summary>
		private VertexPoly3 ToVertexPoly(Poly3 polygon, Vector3 normal, Matrix34 textureMatrix)
		{
			VertexPoly3 vertexPoly = new VertexPoly3();
			foreach (Vector3 point in polygon.Points) {
				Vector3 texturePoint = textureMatrix.MultPoint(point);
				vertexPoly.Points.Add(new Vertex3(point.x, point.y, point.z, texturePoint.x, texturePoint.y, normal.x, normal.y, normal.z));
			}
			return vertexPoly;
		}

		/// <summary>
		/// Builds a closed prism of the given thickness from polygon and subtracts the element's
		/// hole solids. The offset runs along the plane normal, turned to point upward. Faces: the
		/// top is polygon plus offset, the bottom is polygon reversed, and there is one quad per
		/// edge. Example: normal (0,0,-1) with thickness 0.03 gives offset (0,0,0.03), so the prism
		/// rises above the polygon. A thickness below 0.0001 in magnitude gives a two-sided sheet
		/// instead. Errors are logged and give null.
		/// </summary>
		private Solid ExtrudePolygon(Poly3 polygon, double thickness)
		{
			try {
				Poly3List faces = new Poly3List();
				if (Util.Abs(thickness) < 0.0001) {
					Solid flatSolid = new Solid();
					faces.Add(polygon);
					Poly3 reversed = new Poly3(polygon);
					reversed.Points.Reverse();
					faces.Add(reversed);
					flatSolid.Construct(faces, roofElement.matCladding);
					AECRoofElement.DiffHoleSolids(polygon, roofElement.matCladding, ref flatSolid);
					return flatSolid;
				}
				RoofCrease.GetCreaseDataRef(polygon);
				Plane plane = polygon.GetPolygonPlane();
				Vector3 offset = plane.Normal * thickness;
				// The offset is flipped for a downward normal, so the extrusion goes upward
				// whatever the polygon's winding.
				if (plane.Normal.z < 0.0) {
					offset *= -1.0;
				}
				Poly3 bottom = new Poly3();
				// Reversed so the original outline, used as the lower face, faces the opposite way
				// from the top.
				for (int i = polygon.Points.Count - 1; i >= 0; i--) {
					Vector3 point = polygon.Points[i];
					bottom.Points.Add(new Vector3(point.x, point.y, point.z));
				}
				Poly3 top = new Poly3();
				for (int i = 0; i < polygon.Points.Count; i++) {
					Vector3 point = polygon.Points[i];
					top.Points.Add(point + offset);
				}
				faces.Add(top);
				faces.Add(bottom);
				int count = top.Points.Count;
				for (int i = 0; i < count; i++) {
					int next = i + 1;
					if (next >= count) {
						next = 0;
					}
					Vector3 start = top.Points[i];
					Vector3 end = top.Points[next];
					// Side quad in the order end, start, start below, end below; the cladding
					// builders below use the same order.
					Poly3 side = new Poly3();
					side.Points.Add(new Vector3(end));
					side.Points.Add(new Vector3(start));
					side.Points.Add(start - offset);
					side.Points.Add(end - offset);
					faces.Add(side);
				}
				if (faces.Count > 0) {
					Solid solid = new Solid();
					solid.Construct(faces, roofElement.matCladding);
					AECRoofElement.DiffHoleSolids(polygon, roofElement.matCladding, ref solid);
					return solid;
				}
				return null;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Builds the cladding solid for surface through the crease overload, then subtracts the
		/// openings of its crease. These are the opening solid of each non-null roof window and of
		/// each roof panel flagged CutsOutRoofCladding. Missing opening solids are rebuilt first.
		/// Any exception is logged and returns null, which drops the whole cladding piece.
		/// </summary>
		private Solid CreateCladdingSolid(CyRoofSurface surface)
		{
			try {
				RoofCrease crease = RoofCrease.GetCreaseDataRef(surface);
				Solid solid = CreateCladdingSolid(crease, surface);
				if (solid == null) {
					return null;
				}
				if (crease.RoofWindowList != null) {
					foreach (BaseOpening item in crease.RoofWindowList) {
						BaseRoofWindow roofWindow = (BaseRoofWindow)item;
						if (roofWindow != null) {
							if (roofWindow.OpeningSolid == null) {
								roofWindow.OnReconstructSolidGeometry();
							}
							if (roofWindow.OpeningSolid != null) {
								Solid openingSolid = roofWindow.OpeningSolid.Clone() as Solid;
								if (openingSolid != null) {
									// The clone is moved down by the crease level height before
									// the difference, then disposed, so the window's own opening
									// solid stays unchanged.
									openingSolid.Translate(0.0, 0.0, 0.0 - crease.GetLevelZ());
									solid.Difference(openingSolid);
									openingSolid.Dispose();
								}
							}
						}
					}
				}
				if (crease.RoofPanels != null) {
					foreach (BaseRoofPanel roofPanel in crease.RoofPanels) {
						if (roofPanel == null || !roofPanel.CutsOutRoofCladding) {
							continue;
						}
						if (roofPanel.OpeningSolid == null) {
							roofPanel.OnReconstructSolidGeometry();
						}
						if (roofPanel.OpeningSolid != null) {
							Solid panelSolid = (Solid)roofPanel.OpeningSolid.Clone();
							panelSolid.Translate(0.0, 0.0, 0.0 - crease.GetLevelZ());
							solid.Difference(panelSolid);
							panelSolid.Dispose();
						}
					}
				}
				return solid;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Rebuilds a solid from its face outlines: each face's single contour is mapped by
		/// toLocal, a new solid is constructed from those polygons with materialId, and the result
		/// is mapped back by toGlobal. Returns null if any face has more than one contour, leaving
		/// the caller to keep its original solid; exceptions are logged and give null.
		/// </summary>
		internal static Solid RebuildSolid(Matrix34 toLocal, Matrix34 toGlobal, Solid solid, int materialId)
		{
			try {
				bool simpleFaces = true;
				Poly3ExList faceList = solid.FacesPolys();
				Poly3List faces = new Poly3List();
				foreach (Poly3Ex face in faceList) {
					// A face with holes cannot be rebuilt from its outer contour alone, so the
					// scan stops at the first one.
					if (face.Contours.Count > 1) {
						simpleFaces = false;
						break;
					}
					Poly3 contour = face.Contours[0];
					Poly3 localContour = new Poly3();
					foreach (Vector3 point in contour.Points) {
						localContour.Points.Add(toLocal.MultPoint(point));
					}
					faces.Add(localContour);
				}
				if (simpleFaces) {
					Solid rebuilt = new Solid();
					rebuilt.Construct(faces, materialId);
					rebuilt.Transform(new Matrix4(toGlobal));
					return rebuilt;
				}
				return null;
			}
			catch (Exception ex) {
				Logging.Log(null, ex);
				return null;
			}
		}

		/// <summary>
		/// Builds the cladding solid for surface in one of three ways. With no crease it makes a
		/// two-sided sheet; with a sweep vector on the crease it makes a clipped sweep. Otherwise
		/// it makes a prism from surface down to its matched bottom polygon, or to a lowered copy
		/// when no bottom matches. Sheet and prism solids get a SolidObj tag with the crease
		/// matrix, its inverse as texture matrix, and the hole solids subtracted. Swept solids get
		/// no hole subtraction. Errors are logged and give null.
		/// </summary>
		private Solid CreateCladdingSolid(RoofCrease crease, CyRoofSurface surface)
		{
			try {
				Poly3List faces = new Poly3List();
				Matrix34 creaseMatrix = (crease != null) ? crease.GetMatrix() : new Matrix34();
				Matrix34 inverseMatrix = Matrix34.Invert(creaseMatrix);
				// Clamped to at least 0.001 so the prism never collapses to zero height.
				double thickness = Util.Max(0.001, roofElement.RoofProps.CladdingProps.CladdingThickness);
				int materialId = GetMaterialId(crease);
				if (crease == null) {
					Solid flatSolid = new Solid();
					AECRoofElement.AddFacePoly(faces, surface);
					Poly3 reversed = new Poly3((Poly3)surface);
					reversed.Points.Reverse();
					AECRoofElement.AddFacePoly(faces, reversed);
					flatSolid.Construct(faces, materialId);
					flatSolid.Tag = new SolidObj(creaseMatrix, null, flatSolid, null);
					flatSolid.TextureMatrixInverted = new Matrix34(inverseMatrix);
					AECRoofElement.DiffHoleSolids(surface, materialId, ref flatSolid);
					return flatSolid;
				}
				// Thickness is taken perpendicular to the slope, so the vertical drop is thickness
				// / cos(pitch): 0.02 at a pitch of 30° (0.5236 rad) gives 0.02 / 0.866 ≈ 0.0231.
				double verticalThickness = thickness / Math.Cos(crease.Pitch);
				CyRoofSurface bottom = GetBottomSurface(crease, verticalThickness, surface) as CyRoofSurface;
				// Swept crease: the profile (top curve points, then bottom curve points in
				// reverse) is moved back by the roof's bounding diagonal along the sweep direction
				// and swept twice that far, so it crosses the whole roof. It is then intersected
				// with a vertical prism over the surface's xy outline, from 1 below the roof
				// minimum to 1 above its maximum, which keeps only this surface's part.
				if (surface.Crease.SweepVector != null) {
					if (bottom != null) {
						double roofSize = (roofElement.Roof.Max - roofElement.Roof.Min).Length;
						Vector3 sweepDirection = surface.Crease.SweepVector.Normalized();
						Vector3 sweep = sweepDirection * roofSize;
						Solid sweptSolid = new Solid();
						Poly3 profile = new Poly3();
						Vector3List curvePoints = surface.Crease.CurvePoints;
						foreach (Vector3 curvePoint in curvePoints) {
							profile.Points.Add(curvePoint - sweep);
						}
						curvePoints = bottom.Crease.CurvePoints;
						for (int i = curvePoints.Count - 1; i >= 0; i--) {
							profile.Points.Add(curvePoints[i] - sweep);
						}
						// The profile winding is reversed when the sweep direction, in the crease
						// frame, has a positive x component.
						if (inverseMatrix.MultNormalNotNormalize(sweepDirection).x > 0.0001) {
							profile.Revert();
						}
						sweptSolid.Sweep(profile, sweep * 2.0, materialId, materialId, materialId);
						Poly2 outline = new Poly2();
						foreach (Vector3 point in ((Poly3)surface).Points) {
							outline.Points.Add(new Vector2(point.x, point.y));
						}
						double baseZ = roofElement.Roof.Min.z - 1.0;
						Vector3 height = new Vector3(0.0, 0.0, roofElement.Roof.Max.z - roofElement.Roof.Min.z + 2.0);
						Solid clipSolid = new Solid();
						clipSolid.Sweep(new Poly3(outline, baseZ), height, materialId, materialId, materialId);
						sweptSolid.Intersection(clipSolid);
						// The rebuild frame is the inverse crease frame turned half a turn about
						// Z; if the rebuild fails because a face has holes, the raw swept solid is
						// tagged and returned instead.
						Matrix34 toLocal = inverseMatrix * Matrix34.RotationZ(Math.PI);
						Solid rebuilt = RebuildSolid(toLocal, Matrix34.Invert(toLocal), sweptSolid, materialId);
						if (rebuilt != null) {
							return rebuilt;
						}
						sweptSolid.Tag = new SolidObj(creaseMatrix, null, sweptSolid, crease.ParentSection);
						sweptSolid.TextureMatrixInverted = new Matrix34(inverseMatrix);
						return sweptSolid;
					}
					return null;
				}
				// With no matched bottom, the bottom face is the top points in reverse order,
				// dropped straight down by the vertical thickness.
				if (bottom == null) {
					bottom = new CyRoofSurface();
					for (int i = ((Poly3)surface).Points.Count - 1; i >= 0; i--) {
						Vector3 point = ((Poly3)surface).Points[i];
						((Poly3)bottom).Points.Add(new Vector3(point.x, point.y, point.z - verticalThickness));
					}
					AECRoofElement.AddFacePoly(faces, surface);
					AECRoofElement.AddFacePoly(faces, bottom);
					int count = ((Poly3)surface).Points.Count;
					for (int i = 0; i < count; i++) {
						int next = i + 1;
						if (next >= count) {
							next = 0;
						}
						Vector3 start = ((Poly3)surface).Points[i];
						Vector3 end = ((Poly3)surface).Points[next];
						Poly3 side = new Poly3();
						side.Points.Add(new Vector3(end));
						side.Points.Add(new Vector3(start));
						side.Points.Add(new Vector3(start.x, start.y, start.z - verticalThickness));
						side.Points.Add(new Vector3(end.x, end.y, end.z - verticalThickness));
						AECRoofElement.AddFacePoly(faces, side);
					}
				}
				else {
					// With a matched bottom, each side quad joins point i and i+1 of surface to
					// the same indices of bottom, relying on GetBottomSurface returning points in
					// matching order.
					AECRoofElement.AddFacePoly(faces, surface);
					int count = ((Poly3)surface).Points.Count;
					for (int i = 0; i < count; i++) {
						int next = i + 1;
						if (next >= count) {
							next = 0;
						}
						Vector3 start = ((Poly3)surface).Points[i];
						Vector3 end = ((Poly3)surface).Points[next];
						Vector3 bottomStart = ((Poly3)bottom).Points[i];
						Vector3 bottomEnd = ((Poly3)bottom).Points[next];
						Poly3 side = new Poly3();
						side.Points.Add(new Vector3(end));
						side.Points.Add(new Vector3(start));
						side.Points.Add(new Vector3(bottomStart));
						side.Points.Add(new Vector3(bottomEnd));
						AECRoofElement.AddFacePoly(faces, side);
					}
					((Poly3)bottom).Points.Reverse();
					// The bottom was reversed only after the sides were built, so the bottom face
					// points down while the side pairing still used the original order.
					AECRoofElement.AddFacePoly(faces, bottom);
				}
				if (faces.Count > 0) {
					Solid solid = new Solid();
					solid.Construct(faces, materialId);
					solid.Tag = new SolidObj(creaseMatrix, null, solid, crease.ParentSection);
					solid.TextureMatrixInverted = new Matrix34(inverseMatrix);
					AECRoofElement.DiffHoleSolids(surface, materialId, ref solid);
					return solid;
				}
				return null;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Textured variant of the crease builder, whose faces are VertexPoly3 with explicit
		/// normals and texture coordinates. The top uses the crease's Z axis as its normal and the
		/// bottom the negation, both textured through the inverse crease matrix. Side faces get
		/// their own plane normals through ToVertexPoly. It uses the crease's
		/// RoofCladdingThickness, has no sweep case, no clamping and no hole subtraction, and
		/// appends the solid to both the element's solids and claddingSolids. Returns false on
		/// error.
		/// </summary>
		private bool AddTexturedCladdingSolid(Poly3 polygon)
		{
			try {
				RoofCrease crease = RoofCrease.GetCreaseDataRef(polygon);
				Matrix34 creaseMatrix = (crease != null) ? crease.GetMatrix() : new Matrix34();
				Matrix34 inverseMatrix = Matrix34.Invert(creaseMatrix);
				// The crease Z axis mapped into world space without normalizing; used as the top
				// normal.
				Vector3 topNormal = creaseMatrix.MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0));
				Vector3 bottomNormal = topNormal * -1.0;
				VertexPoly3List faces = new VertexPoly3List();
				int materialId = GetMaterialId(crease);
				if (crease == null) {
					Solid flatSolid = new Solid();
					faces.Add(ToVertexPoly(polygon, topNormal, inverseMatrix));
					Poly3 reversed = new Poly3(polygon);
					reversed.Points.Reverse();
					faces.Add(ToVertexPoly(reversed, bottomNormal, inverseMatrix));
					flatSolid.ConstructEx(faces, materialId);
					flatSolid.Tag = new SolidObj(creaseMatrix, null, flatSolid, null);
					AECRoofElement.AddSolid(roofElement.Solids, flatSolid);
					AECRoofElement.AddSolid(claddingSolids, flatSolid);
					return true;
				}
				double verticalThickness = crease.RoofCladdingThickness / Math.Cos(crease.Pitch);
				Poly3 bottom = GetBottomSurface(crease, verticalThickness, polygon as CyRoofSurface);
				if (bottom == null) {
					bottom = new Poly3();
					for (int i = polygon.Points.Count - 1; i >= 0; i--) {
						Vector3 point = polygon.Points[i];
						bottom.Points.Add(new Vector3(point.x, point.y, point.z - verticalThickness));
					}
					faces.Add(ToVertexPoly(polygon, topNormal, inverseMatrix));
					faces.Add(ToVertexPoly(bottom, bottomNormal, inverseMatrix));
					int count = polygon.Points.Count;
					for (int i = 0; i < count; i++) {
						int next = i + 1;
						if (next >= count) {
							next = 0;
						}
						Vector3 start = polygon.Points[i];
						Vector3 end = polygon.Points[next];
						Poly3 side = new Poly3();
						side.Points.Add(new Vector3(end));
						side.Points.Add(new Vector3(start));
						side.Points.Add(new Vector3(start.x, start.y, start.z - verticalThickness));
						side.Points.Add(new Vector3(end.x, end.y, end.z - verticalThickness));
						faces.Add(ToVertexPoly(side));
					}
				}
				else {
					faces.Add(ToVertexPoly(polygon, topNormal, inverseMatrix));
					int count = polygon.Points.Count;
					for (int i = 0; i < count; i++) {
						int next = i + 1;
						if (next >= count) {
							next = 0;
						}
						Vector3 start = polygon.Points[i];
						Vector3 end = polygon.Points[next];
						Vector3 bottomStart = bottom.Points[i];
						Vector3 bottomEnd = bottom.Points[next];
						Poly3 side = new Poly3();
						side.Points.Add(new Vector3(end));
						side.Points.Add(new Vector3(start));
						side.Points.Add(new Vector3(bottomStart));
						side.Points.Add(new Vector3(bottomEnd));
						faces.Add(ToVertexPoly(side));
					}
					bottom.Points.Reverse();
					faces.Add(ToVertexPoly(bottom, bottomNormal, inverseMatrix));
				}
				if (faces.Count > 0) {
					Solid solid = new Solid();
					solid.ConstructEx(faces, materialId);
					solid.Tag = new SolidObj(creaseMatrix, null, solid, crease.ParentSection);
					AECRoofElement.AddSolid(roofElement.Solids, solid);
					AECRoofElement.AddSolid(claddingSolids, solid);
					return true;
				}
				return false;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Adds one zero-thickness, two-sided solid per polygon of the roof itself (not the
		/// cladding layers) to the element's solids, tagged with the crease frame and with hole
		/// solids subtracted. Unlike the cladding builders it reads each polygon's crease without a
		/// null check and catches nothing, so a failure reaches the caller; it returns true when
		/// the loop completes.
		/// </summary>
		internal bool CreateRoofSolids()
		{
			foreach (Poly3 polygon in roofElement.GetRoofPolygons(roofElement.Roof)) {
				CyRoofSurface surface = (CyRoofSurface)polygon;
				RoofCrease crease = RoofCrease.GetCreaseDataRef(surface);
				Poly3List faces = new Poly3List();
				Matrix34 creaseMatrix = crease.GetMatrix();
				Matrix34 inverseMatrix = Matrix34.Invert(creaseMatrix);
				int materialId = GetMaterialId(crease);
				Solid solid = new Solid();
				AECRoofElement.AddFacePoly(faces, surface);
				Poly3 reversed = new Poly3((Poly3)surface);
				reversed.Points.Reverse();
				AECRoofElement.AddFacePoly(faces, reversed);
				solid.Construct(faces, materialId);
				solid.Tag = new SolidObj(creaseMatrix, null, solid, crease.ParentSection);
				solid.TextureMatrixInverted = new Matrix34(inverseMatrix);
				AECRoofElement.DiffHoleSolids(surface, materialId, ref solid);
				AECRoofElement.AddSolid(roofElement.Solids, solid);
			}
			return true;
		}

		/// <summary>
		/// Starts a fresh claddingSolids list and builds one solid per top cladding polygon.
		/// Returns false only when GetRoofPolygons returns null. With metal cladding it returns
		/// true with the list left empty. Each solid built is added to the element's solids, to
		/// claddingSolids and to the element's temporary chimney clipping list.
		/// </summary>
		internal bool CreateCladdingSolids()
		{
			claddingSolids = new SolidCollList();
			Poly3List polygons = null;
			polygons = roofElement.GetRoofPolygons(roofElement.RoofCladdingTop);
			if (polygons != null) {
				if (roofElement.IsMetalCladding) {
					return true;
				}
				foreach (Poly3 item in polygons) {
					CyRoofSurface surface = (CyRoofSurface)item;
					Solid solid = CreateCladdingSolid(surface);
					if (solid != null) {
						AECRoofElement.AddSolid(roofElement.Solids, solid);
						AECRoofElement.AddSolid(claddingSolids, solid);
						roofElement.TempChimneyClippSolidList.Add(solid);
					}
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Places the gutter template along ray under parent and links the two: the node's Tag
		/// takes the roof edge from ray.Tag, and ray.Tag is replaced by the node. From then on
		/// FindRay no longer finds this ray by its edge, but FindPlacedRay does.
		/// </summary>
		private NcNode PlaceGutter(RayXYZ ray, NcNode template, NcNode parent)
		{
			try {
				NcNode gutterNode = parent.PlaceTemplateNode(true, template, ray, 0.0);
				((NcBaseNode)gutterNode).Tag = (ray.Tag as CyRoofEdge);
				ray.Tag = gutterNode;
				return gutterNode;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Returns null when guttering is off. Otherwise the ray runs from the edge start to P2 and
		/// is moved sideways by the gutter radius plus 0.01 and down by GutterOffset. Example: an
		/// edge along +x has perpendicular (0,1,0); with diameter 0.12 the origin moves by (0,
		/// -0.07, -GutterOffset). The edge stays in Tag until the gutter is placed.
		/// </summary>
		private RayXYZ CreateGutterRay(CyRoofEdge edge)
		{
			try {
				if (!roofElement.RoofProps.CladdingProps.WithGuttering) {
					return null;
				}
				RayXYZ gutterRay = new RayXYZ(true, edge, edge.P2);
				Vector3 offset = Vector3.Normalize(new Vector3(0.0 - gutterRay.Dir.y, gutterRay.Dir.x, 0.0)) * (0.5 * roofElement.RoofProps.CladdingProps.GutterDiameter + 0.01);
				offset.z += roofElement.RoofProps.CladdingProps.GutterOffset;
				gutterRay.Org -= offset;
				gutterRay.Tag = edge;
				return gutterRay;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Finds the ray whose placed node carries edge in its Tag, so it only matches after
		/// PlaceGutter; returns null for a null edge or no match.
		/// </summary>
		private RayXYZ FindPlacedRay(CyRoofEdge edge, RayXYZArray rays)
		{
			if (edge == (Vector3)null) {
				return null;
			}
			foreach (RayXYZ ray in rays.Rays) {
				NcNode node = ray.Tag as NcNode;
				if (node != null && ((Vector3)edge).Equals((object)((NcBaseNode)node).Tag)) {
					return ray;
				}
			}
			return null;
		}

		/// <summary>
		/// Finds the ray whose own Tag still equals edge, that is, one that has not been placed
		/// yet.
		/// </summary>
		private RayXYZ FindRay(CyRoofEdge edge, RayXYZArray rays)
		{
			if (edge == (Vector3)null) {
				return null;
			}
			foreach (RayXYZ ray in rays.Rays) {
				if (((Vector3)edge).Equals(ray.Tag)) {
					return ray;
				}
			}
			return null;
		}

		/// <summary>
		/// Cut plane between two rays, as computed by the roof element; callers skip the cut when
		/// it is null.
		/// </summary>
		private PlanePN GetMiterPlane(RayXYZ first, RayXYZ second)
		{
			return roofElement.TwoEdges2PN(first, second);
		}

		/// <summary>
		/// Shortens a gutter ray at an end where the roof steps a little lower to another surface's
		/// gutter. At each end point, the edge of the same surface meeting there must be type 6 and
		/// the matching neighbour edge type 4. The neighbour's point must lie lower by more than
		/// 0.001 and less than gutterRadius. The neighbour's type 1 edge at that point then gives
		/// the other gutter ray, and this ray is cut back to where the two rays intersect: its
		/// start at the first end, its end at the second. With gutterRadius 0.06, a step of 0.04
		/// trims and a step of 0.1 does not.
		/// </summary>
		private void TrimGutterRay(RayXYZ ray, RayXYZArray rays, double tolerance)
		{
			try {
				CyRoofEdge edge = ray.Tag as CyRoofEdge;
				CyRoofEdgeInfo info = edge.Info;
				Vector3 endPoint = null;
				for (int i = 0; i < 2; i++) {
					endPoint = ((i != 0) ? new Vector3(edge.P2) : new Vector3(edge));
					CyRoofEdge adjacentEdge = info.ParentSurface.FindEdge(edge, endPoint, tolerance);
					if (adjacentEdge == (Vector3)null) {
						continue;
					}
					CyRoofEdgeInfo adjacentInfo = adjacentEdge.Info;
					if (adjacentInfo.TypeID != 6) {
						continue;
					}
					CyRoofSurface neighbourSurface = adjacentInfo.NeighbourSurface;
					if (neighbourSurface == null) {
						continue;
					}
					CyRoofEdge neighbourEdge = neighbourSurface.FindEdge(adjacentEdge.Info.NeighbourEdge, endPoint, tolerance);
					if (neighbourEdge == (Vector3)null) {
						continue;
					}
					CyRoofEdgeInfo neighbourInfo = neighbourEdge.Info;
					if (neighbourInfo == null || neighbourInfo.TypeID != 4) {
						continue;
					}
					Vector3 neighbourPoint = null;
					if (i == 0) {
						neighbourPoint = new Vector3(neighbourEdge);
					}
					else {
						neighbourPoint = new Vector3(neighbourEdge.P2);
					}
					double drop = endPoint.z - neighbourPoint.z;
					if (!(drop > 0.001) || !(drop < gutterRadius)) {
						continue;
					}
					CyRoofEdge eaveEdge = neighbourSurface.FindEdge(1, neighbourPoint, tolerance);
					if (eaveEdge == (Vector3)null) {
						continue;
					}
					// FindRay matches on the edge held in Tag, so this lookup only works while the
					// gutter rays are still unplaced.
					RayXYZ otherRay = FindRay(eaveEdge, rays);
					if (otherRay != null) {
						double parameter = 0.0;
						Vector3 intersection = RayXYZ.InterSectionTwoRays(otherRay, ray, ref parameter);
						if (intersection != (Vector3)null) {
							RayXYZ trimmedRay = null;
							if (i == 0) {
								trimmedRay = new RayXYZ(true, intersection, ray.End);
							}
							else {
								trimmedRay = new RayXYZ(true, ray.Org, intersection);
							}
							// The ray is changed in place, so rays handled later in the loop see
							// the trimmed version.
							ray.Org = trimmedRay.Org;
							ray.Dir = trimmedRay.Dir;
						}
					}
				}
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Trims each gutter ray; must run before PlaceGutter replaces the ray tags.
		/// </summary>
		private void TrimGutterRays(RayXYZArray rays, double tolerance)
		{
			foreach (RayXYZ ray in rays.Rays) {
				TrimGutterRay(ray, rays, tolerance);
			}
		}

		/// <summary>
		/// Adds saw cuts to the gutter node of one placed ray at each end, depending on the edge of
		/// the same surface that meets that end. For type 6, if the neighbour's matching edge is
		/// type 1, this gutter is mitred against that surface's placed gutter. If it is type 4 and
		/// the height step passes the same test as in TrimGutterRay, both gutters get the same cut.
		/// For type 8, the neighbour's type 1 edge at the point gives the partner gutter, cut with
		/// the last saw flag set to true. An exception is logged and skips the remaining ends of
		/// this ray.
		/// </summary>
		private void PlaceGutterCuts(RayXYZ ray, RayXYZArray rays, double tolerance)
		{
			try {
				NcNode gutterNode = ray.Tag as NcNode;
				CyRoofEdge edge = ((NcBaseNode)gutterNode).Tag as CyRoofEdge;
				CyRoofEdgeInfo info = edge.Info;
				CyRoofEdge adjacentEdge = null;
				Vector3 endPoint = null;
				for (int i = 0; i < 2; i++) {
					endPoint = ((i != 0) ? new Vector3(edge.P2) : new Vector3(edge));
					adjacentEdge = info.ParentSurface.FindEdge(edge, endPoint, tolerance);
					if (adjacentEdge == (Vector3)null) {
						continue;
					}
					CyRoofEdgeInfo adjacentInfo = adjacentEdge.Info;
					switch (adjacentInfo.TypeID) {
						case 6: {
								CyRoofSurface neighbourSurface = adjacentInfo.NeighbourSurface;
								if (neighbourSurface == null) {
									continue;
								}
								CyRoofEdge neighbourEdge = neighbourSurface.FindEdge(adjacentEdge.Info.NeighbourEdge, endPoint, tolerance);
								if (neighbourEdge == (Vector3)null) {
									continue;
								}
								CyRoofEdgeInfo neighbourInfo = neighbourEdge.Info;
								if (neighbourInfo == null) {
									continue;
								}
								switch (neighbourInfo.TypeID) {
									case 1: {
											RayXYZ otherRay = FindPlacedRay(neighbourEdge, rays);
											PlanePN cutPlane = GetMiterPlane(ray, otherRay);
											if (cutPlane != null) {
												CncSaws.CNC_PlaceSaw(gutterNode, endPoint, cutPlane, null, 0.0, false);
											}
											continue;
										}
									case 4: {
											Vector3 neighbourPoint = null;
											if (i == 0) {
												neighbourPoint = new Vector3(neighbourEdge);
											}
											else {
												neighbourPoint = new Vector3(neighbourEdge.P2);
											}
											double drop = endPoint.z - neighbourPoint.z;
											if (!(drop > 0.001) || !(drop < gutterRadius)) {
												continue;
											}
											CyRoofEdge eaveEdge = neighbourSurface.FindEdge(1, neighbourPoint, tolerance);
											if (eaveEdge == (Vector3)null) {
												continue;
											}
											RayXYZ otherRay = FindPlacedRay(eaveEdge, rays);
											if (otherRay == null) {
												continue;
											}
											PlanePN cutPlane = GetMiterPlane(ray, otherRay);
											if (cutPlane == null) {
												continue;
											}
											// Both gutters are cut here, whereas in the type 1
											// case above each gutter only cuts itself when its own
											// ray is processed.
											CncSaws.CNC_PlaceSaw(gutterNode, endPoint, cutPlane, null, 0.0, false);
											NcNode otherNode = otherRay.Tag as NcNode;
											if (otherNode != null) {
												CncSaws.CNC_PlaceSaw(otherNode, endPoint, cutPlane, null, 0.0, false);
											}
											continue;
										}
								}
								continue;
							}
						case 8: {
								CyRoofSurface neighbourSurface = adjacentInfo.NeighbourSurface;
								if (neighbourSurface != null) {
									CyRoofEdge eaveEdge = neighbourSurface.FindEdge(1, endPoint, tolerance);
									RayXYZ otherRay = FindPlacedRay(eaveEdge, rays);
									PlanePN cutPlane = GetMiterPlane(ray, otherRay);
									if (cutPlane != null) {
										CncSaws.CNC_PlaceSaw(gutterNode, endPoint, cutPlane, null, 0.0, true);
									}
								}
								continue;
							}
					}
				}
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Must run after PlaceGutter, since ray.Tag is read as the placed node.
		/// </summary>
		private void PlaceGutterCuts(RayXYZArray rays, double tolerance)
		{
			foreach (RayXYZ ray in rays.Rays) {
				PlaceGutterCuts(ray, rays, tolerance);
			}
		}

		/// <summary>
		/// Places a ridge tile along edge from its lower end to its higher end. Returns null when
		/// ridge tiles are off, a side surface is missing or curved, the edge is too short, or
		/// placement fails. Type 6 and 7 edges must be at least 1.2 tile diameters long and start
		/// 0.4 diameters up from the lower end. Other edges only need 0.01 and are extended by 0.4
		/// diameters at each end where a type 6 edge of the same surface meets. Example: diameter
		/// 0.25 requires 0.3 and shifts by 0.1.
		/// </summary>
		private RayXYZ PlaceRidgeTile(CyRoofEdge edge, NcNode template, NcNode parent)
		{
			try {
				if (!roofElement.RoofProps.CladdingProps.WithRidgeTiles) {
					return null;
				}
				CyRoofEdgeInfo info = edge.Info;
				CyRoofSurface parentSurface = info.ParentSurface;
				CyRoofSurface neighbourSurface = info.NeighbourSurface;
				if (parentSurface == null || neighbourSurface == null) {
					return null;
				}
				if (parentSurface.IsCurved || neighbourSurface.IsCurved) {
					return null;
				}
				Vector3 start = new Vector3(edge);
				Vector3 end = new Vector3(edge.P2);
				if (start.z > end.z) {
					Vector3 swap = start;
					start = end;
					end = swap;
				}
				RayXYZ tileRay = new RayXYZ(true, start, end);
				if (info.TypeID == 6 || info.TypeID == 7) {
					if (tileRay.Dir.Length < 1.2 * roofElement.RoofProps.CladdingProps.RidgeTilesDiameter) {
						return null;
					}
					Vector3 overhang = Vector3.Normalize(tileRay.Dir) * (0.4 * roofElement.RoofProps.CladdingProps.RidgeTilesDiameter);
					tileRay = new RayXYZ(true, tileRay.Org + overhang, tileRay.End);
				}
				else {
					if (tileRay.Dir.Length < 0.01) {
						return null;
					}
					Vector3 overhang = Vector3.Normalize(tileRay.Dir) * (0.4 * roofElement.RoofProps.CladdingProps.RidgeTilesDiameter);
					if (parentSurface.FindEdge(edge, 6, tileRay.Org, 0.001) != (Vector3)null) {
						// Moving Org back and growing Dir by the same vector extends the start
						// while keeping the end fixed.
						tileRay.Org -= overhang;
						tileRay.Dir += overhang;
					}
					if (parentSurface.FindEdge(edge, 6, tileRay.End, 0.001) != (Vector3)null) {
						// Growing only Dir extends the far end.
						tileRay.Dir += overhang;
					}
				}
				NcNode tileNode = parent.PlaceTemplateNode(true, template, tileRay, 0.0);
				if (tileNode == null) {
					return null;
				}
				((NcBaseNode)tileNode).Tag = edge;
				tileRay.Tag = tileNode;
				return tileRay;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Places a verge tile running from P2 back to the edge start. It uses the right template
		/// when the edge rises or stays level from start to P2, and the left one when it falls. At
		/// each end where an edge of the same surface of type 2 or 5 meets, the neighbour surface's
		/// type 4 edge at that point gives a second ray, and the two rays define a mitre cut on the
		/// tile. The second ray starts at this edge's start when the neighbour edge begins there.
		/// Returns null for a missing or curved surface or a failed placement.
		/// </summary>
		private RayXYZ PlaceVergeTile(CyRoofEdge edge, NcNode leftTemplate, NcNode rightTemplate, NcNode parent)
		{
			try {
				CyRoofSurface parentSurface = edge.Info.ParentSurface;
				if (parentSurface == null) {
					return null;
				}
				if (parentSurface.IsCurved) {
					return null;
				}
				int side = 1;
				Vector3 start = new Vector3(edge);
				Vector3 end = new Vector3(edge.P2);
				if (end.z < start.z) {
					side = 0;
				}
				RayXYZ vergeRay = new RayXYZ(true, end, start);
				NcNode vergeNode = null;
				vergeNode = ((side != 1) ? parent.PlaceTemplateNode(true, leftTemplate, vergeRay, 0.0) : parent.PlaceTemplateNode(true, rightTemplate, vergeRay, 0.0));
				if (vergeNode == null) {
					return null;
				}
				CyRoofEdge adjacentEdge = null;
				for (int i = 0; i < 2; i++) {
					Vector3 point = null;
					point = ((i != 0) ? vergeRay.End : vergeRay.Org);
					adjacentEdge = parentSurface.FindEdge(edge, point, 0.001);
					if (adjacentEdge == (Vector3)null) {
						continue;
					}
					CyRoofEdgeInfo adjacentInfo = adjacentEdge.Info;
					if (adjacentInfo.TypeID != 2 && adjacentInfo.TypeID != 5) {
						continue;
					}
					CyRoofEdge neighbourVerge = adjacentInfo.NeighbourSurface.FindEdge(4, point, 0.001);
					if (neighbourVerge != (Vector3)null) {
						Vector3 neighbourStart = new Vector3(neighbourVerge);
						Vector3 neighbourEnd = new Vector3(neighbourVerge.P2);
						RayXYZ neighbourRay = null;
						neighbourRay = ((!(neighbourStart.GetDistanceTo(start) < 0.001)) ? new RayXYZ(true, neighbourEnd, neighbourStart) : new RayXYZ(true, neighbourStart, neighbourEnd));
						PlanePN cutPlane = GetMiterPlane(vergeRay, neighbourRay);
						if (cutPlane != null) {
							CncSaws.CNC_PlaceSaw(vergeNode, point, cutPlane, null, 0.0, true);
						}
					}
				}
				((NcBaseNode)vergeNode).Tag = edge;
				vergeRay.Tag = vergeNode;
				return vergeRay;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Intersects the two surface planes to get their shared line, and intersects copies of
		/// both planes shifted parallel by 1 to get a second line. The plumb point from the first
		/// line's origin onto the second gives the direction in which the shifted line moved. The
		/// cross product of that direction with the line direction is returned: a unit vector
		/// perpendicular to both. Errors are logged and give null.
		/// </summary>
		private Vector3 GetValleyDirection(CyRoofSurface first, CyRoofSurface second)
		{
			try {
				PlanePN firstPlane = new PlanePN(((Poly3)first).Points[0], ((Poly3)first).GetPolygonPlane().Normal);
				PlanePN secondPlane = new PlanePN(((Poly3)second).Points[0], ((Poly3)second).GetPolygonPlane().Normal);
				PlanePN firstOffsetPlane = PlanePN.CloneParallel(firstPlane, 1.0);
				PlanePN secondOffsetPlane = PlanePN.CloneParallel(secondPlane, 1.0);
				RayXYZ valleyLine = RayXYZ.GetInterRay(firstPlane, secondPlane);
				RayXYZ offsetLine = RayXYZ.GetInterRay(firstOffsetPlane, secondOffsetPlane);
				Vector3 plumbPoint = new Vector3();
				bool onRay = false;
				double distance = 0.0;
				RayXYZ.GetPlumbPoint(offsetLine, valleyLine.Org, 1E-08, ref plumbPoint, ref distance, ref onRay);
				return Vector3.CrossProduct(valleyLine.Dir.Normalized(), Vector3.Normalize(plumbPoint - valleyLine.Org));
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Creates a valley flashing beam node under parent for a valley edge and returns its ray,
		/// running from the lower edge end to the higher one. Returns null when flashing is off, a
		/// side surface is curved, the edge is shorter than 0.01, or node creation fails. The beam
		/// is as long as the edge, as wide as the two sides' shares computed below, and as high as
		/// the cladding thickness plus the flashing width.
		/// </summary>
		private RayXYZ CreateValleyFlashing(CyRoofEdge edge, NcNode parent, Poly3List roofPolygons)
		{
			try {
				if (!roofElement.RoofProps.CladdingProps.WithValleyFlashing) {
					return null;
				}
				if (edge.Info.ParentSurface.IsCurved) {
					return null;
				}
				if (edge.Info.NeighbourSurface.IsCurved) {
					return null;
				}
				Vector3 start = new Vector3(edge);
				Vector3 end = new Vector3(edge.P2);
				if (start.z > end.z) {
					Vector3 swap = start;
					start = end;
					end = swap;
				}
				RayXYZ valleyRay = new RayXYZ(true, start, end);
				if (valleyRay.Dir.Length < 0.01) {
					return null;
				}
				CyRoofEdgeInfo info = edge.Info;
				CyRoofSurface parentSurface = info.ParentSurface;
				CyRoofSurface neighbourSurface = info.NeighbourSurface;
				PlanePN parentPlane = new PlanePN(((Poly3)parentSurface).Points[0], ((Poly3)parentSurface).GetPolygonPlane().Normal);
				PlanePN neighbourPlane = new PlanePN(((Poly3)neighbourSurface).Points[0], ((Poly3)neighbourSurface).GetPolygonPlane().Normal);
				parentPlane.InParallelDisplace(0.0 - roofElement.RoofProps.CladdingProps.ValleyFlushingOffset);
				neighbourPlane.InParallelDisplace(0.0 - roofElement.RoofProps.CladdingProps.ValleyFlushingOffset);
				// Projects the original start onto the line where both planes meet once lowered by
				// the flashing offset; end keeps the original edge vector.
				start = RayXYZ.GetInterRay(parentPlane, neighbourPlane).GetPlumbPoint(start);
				end = start + valleyRay.Dir;
				Matrix34 beamMatrix = Matrix34.FromTwoPoints(start, end);
				Matrix34 inverseMatrix = Matrix34.Invert(beamMatrix);
				Vector3 leftNormal = inverseMatrix.MultNormalNotNormalize(parentPlane.Normal);
				Vector3 rightNormal = inverseMatrix.MultNormalNotNormalize(neighbourPlane.Normal);
				// The normals are swapped so that the one with positive y in the beam frame ends
				// up as the right side.
				if (leftNormal.y > 0.0) {
					Vector3 swap = leftNormal;
					leftNormal = rightNormal;
					rightNormal = swap;
				}
				// Each side's share of the width is the flashing width times |z| of that side's
				// normal in the beam frame, and the beam is shifted sideways by leftWidth minus
				// half the total. Example: width 0.3 with |z| values 0.8 and 0.6 gives 0.24 and
				// 0.18, a total of 0.42 and a shift of 0.24 - 0.21 = 0.03.
				double leftWidth = roofElement.RoofProps.CladdingProps.ValleyFlushingWidth * Util.Abs(leftNormal.z);
				double totalWidth = roofElement.RoofProps.CladdingProps.ValleyFlushingWidth * Util.Abs(rightNormal.z) + leftWidth;
				double shift = leftWidth - 0.5 * totalWidth;
				beamMatrix = Matrix34.Translation(0.0, shift, 0.0) * beamMatrix;
				NcNode valleyNode = parent.CreateBeamNode(true, "valleyMetal", beamMatrix, eAxisPosture.eAP_XPY, valleyRay.Dir.Length, totalWidth, roofElement.RoofProps.CladdingProps.CladdingThickness + roofElement.RoofProps.CladdingProps.ValleyFlushingWidth, roofElement.matCladding);
				if (valleyNode == null) {
					return null;
				}
				((NcBaseObj)valleyNode).Typ = 10305;
				// The page links the parts: page.Tag is the edge, the edge's NcComponent is the
				// page, the node's Tag is the page and the ray's Tag is the node; PlaceValleyCuts,
				// ComputeValleyJoinPlanes and ProcessValleyFlashings follow this chain.
				NcPage page = new NcPage(valleyNode, eRefPageTyp.ePT_NCR_BP, true);
				page.Tag = edge;
				edge.Info.NcComponent = page;
				((NcBaseNode)valleyNode).Tag = page;
				valleyRay.Tag = valleyNode;
				return valleyRay;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Works out up to two cut planes where this valley flashing meets another one at point,
		/// across adjacentEdge. Planes are filled from index 0 after planeCount is reset, so planes
		/// the caller gathered before are overwritten. The other valley is the neighbour's edge at
		/// point; it must be type 8 or 9 and have a page on itself or on its neighbour edge. On
		/// each side, the two valleys' planes are intersected at the flashing top. The cut runs
		/// from the valleys' meeting point to where that line pierces this flashing's side face, or
		/// else along the line where both flashings' side faces meet. otherNode defaults to the
		/// other page's parent.
		/// </summary>
		private bool ComputeValleyJoinPlanes(CyRoofEdge valleyEdge, Vector3 point, CyRoofEdge adjacentEdge, ref NcNode otherNode, ref int planeCount, ref PlanePN[] planes)
		{
			valleyJoinCount++;
			try {
				planeCount = 0;
				// The flashing top and bottom lie below the roof planes by the offset, and by the
				// offset plus the flashing thickness; a zero thickness leaves nothing to cut.
				double topOffset = (0.0 - roofElement.RoofProps.CladdingProps.ValleyFlushingOffset);
				double bottomOffset = topOffset - roofElement.RoofProps.CladdingProps.ValleyFlushingThickness;
				if (Util.Abs(bottomOffset - topOffset) < 1E-08) {
					return false;
				}
				CyRoofEdgeInfo adjacentInfo = adjacentEdge.Info;
				CyRoofEdge otherValley = adjacentInfo.NeighbourSurface.FindEdge(adjacentInfo.NeighbourEdge, point, 0.001);
				if (otherValley == (Vector3)null) {
					return false;
				}
				if (otherValley.Info.TypeID != 8 && otherValley.Info.TypeID != 9) {
					return false;
				}
				CyRoofEdgeInfo valleyInfo = valleyEdge.Info;
				CyRoofSurface leftSurface = valleyInfo.ParentSurface;
				CyRoofSurface rightSurface = valleyInfo.NeighbourSurface;
				if (leftSurface == null || rightSurface == null) {
					return false;
				}
				CyRoofSurface otherLeftSurface = otherValley.Info.ParentSurface;
				CyRoofSurface otherRightSurface = otherValley.Info.NeighbourSurface;
				if (otherLeftSurface == null || otherRightSurface == null) {
					return false;
				}
				PlanePN leftPlane = new PlanePN(point, ((Poly3)leftSurface).GetPolygonPlane().Normal);
				PlanePN rightPlane = new PlanePN(point, ((Poly3)rightSurface).GetPolygonPlane().Normal);
				PlanePN otherLeftPlane = new PlanePN(point, ((Poly3)otherLeftSurface).GetPolygonPlane().Normal);
				PlanePN otherRightPlane = new PlanePN(point, ((Poly3)otherRightSurface).GetPolygonPlane().Normal);
				NcPage page = valleyEdge.Info.NcComponent as NcPage;
				// Left and right are assigned per valley in that valley's own page frame: the
				// surface whose normal has positive local y becomes right, as in
				// CreateValleyFlashing.
				if (page.matrixInvers.MultNormalNotNormalize(leftPlane.Normal).y > 0.0) {
					PlanePN swapPlane = leftPlane;
					leftPlane = rightPlane;
					rightPlane = swapPlane;
					CyRoofSurface swapSurface = leftSurface;
					leftSurface = rightSurface;
					rightSurface = swapSurface;
				}
				NcPage otherPage = otherValley.Info.NcComponent as NcPage;
				if (otherPage == null) {
					otherPage = (otherValley.Info.NeighbourEdge.Info.NcComponent as NcPage);
					if (otherPage == null) {
						return false;
					}
				}
				if (otherPage.matrixInvers.MultNormalNotNormalize(otherLeftPlane.Normal).y > 0.0) {
					PlanePN swapPlane = otherLeftPlane;
					otherLeftPlane = otherRightPlane;
					otherRightPlane = swapPlane;
					CyRoofSurface swapSurface = otherLeftSurface;
					otherLeftSurface = otherRightSurface;
					otherRightSurface = swapSurface;
				}
				PlanePN leftTop = PlanePN.CloneParallel(leftPlane, topOffset);
				PlanePN rightTop = PlanePN.CloneParallel(rightPlane, topOffset);
				PlanePN otherLeftTop = PlanePN.CloneParallel(otherLeftPlane, topOffset);
				PlanePN otherRightTop = PlanePN.CloneParallel(otherRightPlane, topOffset);
				PlanePN leftBottom = PlanePN.CloneParallel(leftPlane, bottomOffset);
				PlanePN rightBottom = PlanePN.CloneParallel(rightPlane, bottomOffset);
				PlanePN otherLeftBottom = PlanePN.CloneParallel(otherLeftPlane, bottomOffset);
				PlanePN otherRightBottom = PlanePN.CloneParallel(otherRightPlane, bottomOffset);
				RayXYZ valleyLine = RayXYZ.GetInterRay(leftTop, rightTop);
				RayXYZ otherValleyLine = RayXYZ.GetInterRay(otherLeftTop, otherRightTop);
				// Point where the two valleys' top lines meet; each cut plane below contains it.
				Vector3 meetPoint = RayXYZ.InterSectionTwoRays(valleyLine, otherValleyLine);
				RayXYZ leftJoin = RayXYZ.GetInterRay(leftTop, otherLeftTop);
				RayXYZ rightJoin = RayXYZ.GetInterRay(rightTop, otherRightTop);
				RayXYZ leftBottomJoin = null;
				RayXYZ rightBottomJoin = null;
				// Parallel left planes give no join line; the crease matrix is recomputed and the
				// side-face fallback below is used instead.
				if (leftJoin == null) {
					leftSurface.Crease.ComputeMatrix();
				}
				else {
					leftBottomJoin = RayXYZ.GetInterRay(leftBottom, otherLeftBottom);
				}
				if (rightJoin == null) {
					rightSurface.Crease.ComputeMatrix();
				}
				else {
					rightBottomJoin = RayXYZ.GetInterRay(rightBottom, otherRightBottom);
				}
				NcNode otherParent = otherPage.Parent;
				if (otherParent == null) {
					return false;
				}
				if (otherNode == null) {
					otherNode = otherParent;
				}
				page.GetRay(0.0, 0.0);
				// Side faces of this flashing at ±sizeY/2; the other flashing's side faces are
				// also mapped with this page's inverse matrix.
				PlanePN leftSide = page.GetPlaneXZ(page.sizeY * 0.5) * page.matrixInvers;
				PlanePN rightSide = page.GetPlaneXZ((0.0 - page.sizeY) * 0.5) * page.matrixInvers;
				PlanePN otherLeftSide = otherPage.GetPlaneXZ(otherPage.sizeY * 0.5) * page.matrixInvers;
				PlanePN otherRightSide = otherPage.GetPlaneXZ((0.0 - otherPage.sizeY) * 0.5) * page.matrixInvers;
				// The rest of the work happens in this page's local frame, and each plane is
				// mapped back with page.matrix.
				Vector3 localMeetPoint = page.matrixInvers.MultPoint(meetPoint);
				Vector3 localUp = page.matrixInvers.MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0));
				leftTop *= page.matrixInvers;
				rightTop *= page.matrixInvers;
				if (leftJoin != null) {
					leftJoin *= page.matrixInvers;
					leftBottomJoin *= page.matrixInvers;
					Vector3 topPoint = leftJoin.InterSection(leftSide);
					Vector3 bottomPoint = leftBottomJoin.InterSection(leftSide);
					if (topPoint == (Vector3)null || bottomPoint == (Vector3)null) {
						return false;
					}
					Vector3 toJoin = topPoint - localMeetPoint;
					// The plane holds both the line from the meet point to the join point and the
					// up direction, so it stands vertical in world space.
					Vector3 cutNormal = Vector3.CrossProduct(toJoin.Normalized(), localUp.Normalized());
					planes[planeCount] = new PlanePN(topPoint, cutNormal) * page.matrix;
					planeCount++;
				}
				else {
					RayXYZ sideLine = RayXYZ.GetInterRay(leftSide, otherLeftSide);
					if (sideLine != null) {
						Vector3 sidePoint = sideLine.InterSection(leftTop);
						if (sidePoint != (Vector3)null) {
							Vector3 toSide = sidePoint - localMeetPoint;
							Vector3 sideDirection = sideLine.Dir;
							// Fallback plane containing both the line from the meet point to the
							// side point and the direction where the two side faces meet.
							Vector3 cutNormal = Vector3.CrossProduct(toSide.Normalized(), sideDirection.Normalized());
							planes[planeCount] = new PlanePN(sidePoint, cutNormal) * page.matrix;
							planeCount++;
						}
					}
				}
				if (rightJoin != null) {
					rightJoin *= page.matrixInvers;
					rightBottomJoin *= page.matrixInvers;
					Vector3 topPoint = rightJoin.InterSection(rightSide);
					Vector3 bottomPoint = rightBottomJoin.InterSection(rightSide);
					if (topPoint == (Vector3)null || bottomPoint == (Vector3)null) {
						return false;
					}
					Vector3 toJoin = topPoint - localMeetPoint;
					Vector3 cutNormal = Vector3.CrossProduct(toJoin.Normalized(), localUp.Normalized());
					planes[planeCount] = new PlanePN(topPoint, cutNormal) * page.matrix;
					planeCount++;
				}
				else {
					RayXYZ sideLine = RayXYZ.GetInterRay(rightSide, otherRightSide);
					if (sideLine != null) {
						Vector3 sidePoint = sideLine.InterSection(rightTop);
						if (sidePoint != (Vector3)null) {
							Vector3 toSide = sidePoint - localMeetPoint;
							Vector3 sideDirection = sideLine.Dir;
							Vector3 cutNormal = Vector3.CrossProduct(toSide.Normalized(), sideDirection.Normalized());
							planes[planeCount] = new PlanePN(sidePoint, cutNormal) * page.matrix;
							planeCount++;
						}
					}
				}
				return planeCount > 0;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Places the end cuts of one valley flashing node, reaching the edge from the ray through
		/// the node, page and edge tags. At the high end, edges of both surfaces meeting there give
		/// up to two planes; at the low end, only type 1 and 4 edges give planes. A plain plane is
		/// vertical through the edge midpoint, with a horizontal normal perpendicular to the edge:
		/// direction (3,4,1) gives normal (-0.8,0.6,0). Returns false if a side surface is missing
		/// or on error.
		/// </summary>
		private bool PlaceValleyCuts(RayXYZ ray)
		{
			try {
				NcNode valleyNode = ray.Tag as NcNode;
				CyRoofEdge valleyEdge = (((NcBaseNode)valleyNode).Tag as NcPage).Tag as CyRoofEdge;
				CyRoofEdgeInfo info = valleyEdge.Info;
				CyRoofSurface parentSurface = info.ParentSurface;
				CyRoofSurface neighbourSurface = info.NeighbourSurface;
				if (parentSurface == null || neighbourSurface == null) {
					return false;
				}
				CyRoofEdge neighbourEdge = info.NeighbourEdge;
				Vector3 lowPoint = new Vector3(ray.Org);
				Vector3 highPoint = new Vector3(ray.End);
				// Edges of both surfaces that meet the valley at its upper end.
				CyRoofEdge[] highEdges = new CyRoofEdge[2] {
					parentSurface.FindEdge(valleyEdge, highPoint, 0.001),
					neighbourSurface.FindEdge(neighbourEdge, highPoint, 0.001)
				};
				int planeCount = 0;
				PlanePN[] cutPlanes = new PlanePN[2];
				NcNode otherNode = null;
				CncSaws.eVCutTyp cutType = default(CncSaws.eVCutTyp);
				for (int i = 0; i < 2; i++) {
					if (highEdges[i] != (Vector3)null) {
						CyRoofEdgeInfo edgeInfo = highEdges[i].Info;
						RayXYZ edgeRay = new RayXYZ(true, highEdges[i], highEdges[i].P2);
						if (edgeRay.Dir.Length < 0.01) {
							continue;
						}
						// The edge of the other surface at the high point.
						CyRoofEdge otherEdge = highEdges[1];
						if (i == 1) {
							otherEdge = highEdges[0];
						}
						if (planeCount >= 2) {
							continue;
						}
						switch (edgeInfo.TypeID) {
							case 2:
							case 6:
							case 7:
							case 10: {
									cutPlanes[planeCount] = new PlanePN(edgeRay.Org + edgeRay.Dir * 0.5, Vector3.Normalize(new Vector3(0.0 - edgeRay.Dir.y, edgeRay.Dir.x, 0.0)));
									planeCount++;
									continue;
								}
							case 5: {
									// A join with another valley replaces any planes gathered so
									// far; setting i to 1000 ends the loop, since break only
									// leaves the switch.
									if (ComputeValleyJoinPlanes(valleyEdge, highPoint, highEdges[i], ref otherNode, ref planeCount, ref cutPlanes)) {
										i = 1000;
										break;
									}
									// Otherwise, a type 6 edge on the other surface adds a plane
									// from this edge and then one from that edge.
									if (otherEdge != (Vector3)null && otherEdge.Info.TypeID == 6) {
										cutPlanes[planeCount] = new PlanePN(edgeRay.Org + edgeRay.Dir * 0.5, Vector3.Normalize(new Vector3(0.0 - edgeRay.Dir.y, edgeRay.Dir.x, 0.0)));
										planeCount++;
										// If the other side already supplied a plane, this one
										// fills the second slot and the other edge is not added
										// again.
										if (planeCount > 1) {
											continue;
										}
										RayXYZ otherRay = new RayXYZ(true, otherEdge, otherEdge.P2);
										if (!(otherRay.Dir.Length < 0.01)) {
											cutPlanes[planeCount] = new PlanePN(otherRay.Org + otherRay.Dir * 0.5, Vector3.Normalize(new Vector3(0.0 - otherRay.Dir.y, otherRay.Dir.x, 0.0)));
											planeCount++;
											// The V-cut (its type chosen by the saw) is used only when
											// a second plane from the opposite hip was added.
											cutType = CncSaws.eVCutTyp.VT_Left;
										}
									}
									break;
								}
						}
					}
				}
				if (planeCount > 0) {
					// The second plane may be null when only one was found.
					CncSaws.CNC_PlaceSaw(valleyNode, highPoint, cutPlanes[0], cutPlanes[1], 0.0, true, cutType);
					// otherNode is only set by a successful join, and that node gets the same
					// cuts.
					if (otherNode != null) {
						CncSaws.CNC_PlaceSaw(otherNode, highPoint, cutPlanes[0], cutPlanes[1], 0.0, true, cutType);
					}
				}
				CyRoofEdge[] lowEdges = new CyRoofEdge[2] {
					parentSurface.FindEdge(valleyEdge, lowPoint, 0.001),
					neighbourSurface.FindEdge(neighbourEdge, lowPoint, 0.001)
				};
				planeCount = 0;
				// Cleared so the high-end planes do not carry over into the low-end cut.
				cutPlanes[0] = (cutPlanes[1] = null);
				for (int j = 0; j < 2; j++) {
					if (!(lowEdges[j] != (Vector3)null)) {
						continue;
					}
					CyRoofEdgeInfo edgeInfo = lowEdges[j].Info;
					RayXYZ edgeRay = new RayXYZ(true, lowEdges[j], lowEdges[j].P2);
					if (!(edgeRay.Dir.Length < 0.01)) {
						switch (edgeInfo.TypeID) {
							case 1:
							case 4: {
									cutPlanes[planeCount] = new PlanePN(edgeRay.Org + edgeRay.Dir * 0.5, Vector3.Normalize(new Vector3(0.0 - edgeRay.Dir.y, edgeRay.Dir.x, 0.0)));
									planeCount++;
									break;
								}
						}
					}
				}
				if (planeCount > 0) {
					CncSaws.CNC_PlaceSaw(valleyNode, lowPoint, cutPlanes[0], cutPlanes[1], 0.0, true);
				}
				return true;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Runs only when valley flashing is enabled, and first places each flashing's end cuts. A
		/// new metal tree then replaces the current one. For each flashing, a cutter block sized by
		/// the page width and the flashing thickness gives left and right planes. These are lowered
		/// by the flashing offset and used for a saw at the base page. A node inserted from the
		/// valley node into the metal tree gets the cladding material and the valley node's global
		/// matrix. The planes are then raised by 0.02 for a second saw at the ML page.
		/// </summary>
		private bool ProcessValleyFlashings(RayXYZArray rays)
		{
			try {
				if (!roofElement.RoofProps.CladdingProps.WithValleyFlashing) {
					return false;
				}
				foreach (RayXYZ ray in rays.Rays) {
					PlaceValleyCuts(ray);
				}
				// Replaces the tree that CreateMetalParts created.
				metalTree = new NcTree();
				foreach (RayXYZ valleyRay in rays.Rays) {
					RayXYZ cutRay = new RayXYZ(valleyRay);
					NcNode valleyNode = valleyRay.Tag as NcNode;
					NcPage page = ((NcBaseNode)valleyNode).Tag as NcPage;
					CyRoofEdge valleyEdge = page.Tag as CyRoofEdge;
					ae.DormerRafterAxisBlock cutter = new ae.DormerRafterAxisBlock(new Vector2(page.sizeY, roofElement.RoofProps.CladdingProps.ValleyFlushingThickness));
					PlanePN leftPlane = new PlanePN();
					PlanePN rightPlane = new PlanePN();
					// cutRay is a copy, so ComputeCutPlanes can adjust it without changing the
					// stored valley ray; a flashing whose planes fail gets no saws and no metal
					// node.
					if (!cutter.ComputeCutPlanes(valleyEdge, ref cutRay, ref leftPlane, ref rightPlane)) {
						continue;
					}
					PlanePN basePlane = new NcPage(valleyNode, eRefPageTyp.ePT_NCR_BP, true).GetPlaneXY(0.0);
					leftPlane.InParallelDisplace(0.0 - roofElement.RoofProps.CladdingProps.ValleyFlushingOffset);
					rightPlane.InParallelDisplace(0.0 - roofElement.RoofProps.CladdingProps.ValleyFlushingOffset);
					CncSaws.CNC_PlaceSawValleyHipRidge(valleyNode, basePlane.Point, leftPlane, rightPlane);
					NcNode metalNode = ((NcBaseTree)metalTree).Root.InsertBough(valleyNode);
					double height = ((NcBaseObj)metalNode).GetParaDouble("HZ");
					((NcBaseObj)metalNode).SetParaDouble("HZ", height + 0.0);
					((NcBaseObj)metalNode).MaterialID = roofElement.matCladding;
					metalNode.TransformCoordinates(true, Matrix34.Translation(0.0, 0.0, 0.0 - 0.0) * ((NcBaseObj)valleyNode).ComputeGlobalMatrix());
					leftPlane.InParallelDisplace(0.02);
					rightPlane.InParallelDisplace(0.02);
					basePlane = new NcPage(valleyNode, eRefPageTyp.ePT_NCR_ML, true).GetPlaneXY(0.0);
					CncSaws.CNC_PlaceSawValleyHipRidge(valleyNode, basePlane.Point, leftPlane, rightPlane);
				}
				return true;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// True for the sheet claddings that are screwed onto the battens (corrugated and trapezoidal sheets).
		/// </summary>
		internal bool IsScrewPanel()
		{
			RoofCladdingType type = roofElement.RoofProps.CladdingProps.CladdingType;
			return type == RoofCladdingType.CorrugatedSheet || type == RoofCladdingType.Trapeze || type == RoofCladdingType.CORRUGATEDSHEET || type == RoofCladdingType.Trapezprofil;
		}

		/// <summary>
		/// Places the metal trim for the top cladding polygons under parent, choosing by each
		/// edge's type id. Type 1 gets gutters. Types 2, 6 and 7 get ridge tiles, only for active
		/// edges and not on metal cladding. Type 4 gets verge tiles when enabled, and types 8 and 9
		/// get valley flashings for active edges. Gutters then go through three ordered steps: trim
		/// while the rays still carry their edges, place, then cut against the placed neighbours.
		/// Valley flashings are processed last. Returns false if an exception escapes.
		/// </summary>
		internal bool CreateMetalParts(NcNode parent)
		{
			try {
				metalTree = new NcTree();
				NcNode gutterTemplate = NcTree.CreateTemplateRaingutter("GUTTER", roofElement.RoofProps.CladdingProps.GutterDiameter, 0.005, roofElement.matRainGutter);
				NcNode ridgeTemplate = NcTree.CreateTemplateRidgeTile("RTILE", roofElement.RoofProps.CladdingProps.RidgeTilesDiameter, roofElement.matRidgeTile);
				NcNode leftVergeTemplate = NcTree.CreateTemplateVergeTile("LEFT", 0, 0.05, 0.08, 0.005, roofElement.matVergeTile);
				NcNode rightVergeTemplate = NcTree.CreateTemplateVergeTile("RIGHT", 1, 0.05, 0.08, 0.005, roofElement.matVergeTile);
				RayXYZArray gutterRays = new RayXYZArray();
				RayXYZArray valleyRays = new RayXYZArray();
				Poly3List roofPolygons = roofElement.GetRoofPolygons(roofElement.RoofCladdingTop);
				foreach (Poly3 polygon in roofPolygons) {
					CyRoofSurface surface = (CyRoofSurface)polygon;
					foreach (Vector3 edgePoint in surface.GetEdgeList(true)) {
						CyRoofEdge edge = (CyRoofEdge)edgePoint;
						CyRoofEdgeInfo info = edge.Info;
						if (info == null) {
							continue;
						}
						int edgeType = info.TypeID;
						if (edgeType != 1) {
							if (edgeType == 2 || edgeType == 6 || edgeType == 7) {
								if (info.IsActive && !roofElement.IsMetalCladding) {
									PlaceRidgeTile(edge, ridgeTemplate, parent);
								}
							}
							else if (edgeType != 4) {
								if (edgeType == 8 || edgeType == 9) {
									if (info.IsActive) {
										RayXYZ valleyRay = CreateValleyFlashing(edge, parent, roofPolygons);
										if (valleyRay != null) {
											valleyRays.Add(valleyRay);
										}
									}
									else if (!surface.IsFromDormer && info.NeighbourSurface != null && info.NeighbourSurface.IsFromDormer) {
										// An inactive valley on a surface not flagged
										// IsFromDormer, next to one that is, takes its flashing
										// from the neighbour's edge when that edge is active; an
										// exception here is swallowed so the edge loop carries on.
										try {
											CyRoofEdge neighbourEdge = info.NeighbourEdge;
											if (neighbourEdge.Info.IsActive) {
												RayXYZ neighbourValleyRay = CreateValleyFlashing(neighbourEdge, parent, roofPolygons);
												if (neighbourValleyRay != null) {
													valleyRays.Add(neighbourValleyRay);
												}
											}
										}
										catch {
										}
									}
								}
							}
							else if (roofElement.RoofProps.CladdingProps.WithVergeTiles) {
								PlaceVergeTile(edge, leftVergeTemplate, rightVergeTemplate, parent);
							}
						}
						else {
							RayXYZ gutterRay = CreateGutterRay(edge);
							if (gutterRay != null) {
								gutterRays.Add(gutterRay);
							}
						}
					}
				}
				// One tolerance serves the edge lookups during both trimming and cutting.
				double tolerance = 0.001;
				TrimGutterRays(gutterRays, tolerance);
				foreach (RayXYZ ray in gutterRays.Rays) {
					PlaceGutter(ray, gutterTemplate, parent);
				}
				PlaceGutterCuts(gutterRays, tolerance);
				ProcessValleyFlashings(valleyRays);
				return true;
			}
			catch (Exception ex) {
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Null before CreateMetalParts; after ProcessValleyFlashings it holds the valley metal
		/// nodes.
		/// </summary>
		internal NcTree MetalTree
		{
			get {
				return metalTree;
			}
		}

		/// <summary>
		/// Null before CreateCladdingSolids; left empty for metal cladding.
		/// </summary>
		internal SolidCollList CladdingSolids
		{
			get {
				return claddingSolids;
			}
		}
	}
}
