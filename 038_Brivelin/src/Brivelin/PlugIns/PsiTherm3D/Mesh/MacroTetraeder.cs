/*
 * Represents one tetrahedral macro element whose four corner nodes are indices into the owning
 * detail's MacroMesh.coords; its edges, faces, volume, intersection tests, clipping and export are
 * all computed from those indices. GetEdges and GetFaces fix the local order of the six edges and
 * four faces, and the other methods rely on it: boundary face positions are indices into the
 * GetFaces array, and the clipping code walks the GetEdges array. Refine replaces this element's
 * nodes and returns new sibling tetrahedra, reordering the caller's node list in place.
 * SetBoundaryFaceInfos must run before SetBoundaryFaceFlags, GetBoundaryFacePolys, IsOnBoundary
 * and GetBoundarySuperElementPolyIndex, because those read the arrays it fills.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;

using Brivelin.CyAEC.Elements;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;
using Brivelin.BridaRen.Lib3D;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Brivelin.CySolid;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm3D.Mesh
{
	/// <summary>
	/// Zusammenfassung für MacroTetraederc.
	/// </summary>
	[Serializable]
	public class MacroTetraeder : MacroFemEle, ISerializable
	{
		#region Member
		/// <summary>
		/// Runs parallel to boundaryFaceInds: position k holds the index in the superEleFaces list
		/// that SetBoundaryFaceInfos was given, for the boundary face stored at position k there.
		/// It stays null until that method finds a matching face. GetObjectData writes only base
		/// data, so this array is not part of the serialized state.
		/// </summary>
		private Int32[] boundarySuperPolyInds = null;
		#endregion

        #region Constructor/Destructor/Declaration
		
		/// <summary>
		/// Allocates the four node slots, all zero, so the other constructor and deserialization
		/// can fill them.
		/// </summary>
		public MacroTetraeder(ISuperElement3D parent)
			:
			base(parent)
		{
			nodes = new Int32[4];
		}
		/// <summary>
		/// Needs parent to be an AECElement whose Parent is a PsiDetail3DElement, because the mesh
		/// is read from there. With checkDirection the first three nodes are ordered against the
		/// fourth; without it they are stored exactly as given.
		/// </summary>
		public MacroTetraeder(ISuperElement3D parent, Int32 n1, Int32 n2, Int32 n3, Int32 n4, Boolean checkDirection)
			:
			this(parent)
		{
			MacroMesh mesh = (((AECElement)this.parent).Parent as PsiDetail3DElement).DataMacroMesh;
			if (checkDirection)
			{
				// Uses the signed distance from Plane.GetDistance for the plane through n1, n2,
				// n3. If n4 lies more than 1e-10 on the negative side, the order is kept.
				// Otherwise n2 and n3 are swapped, which reverses the winding of the first face. A
				// distance of +0.5 therefore stores n1, n3, n2, n4, and so does a nearly coplanar
				// n4.
				Plane pl = new Plane(mesh.coords[n1].coord, mesh.coords[n2].coord, mesh.coords[n3].coord);
				if (pl.GetDistance(mesh.coords[n4].coord) < -1e-10)
				{
					this.nodes[0] = n1;
					this.nodes[1] = n2;
					this.nodes[2] = n3;
					this.nodes[3] = n4;
				}
				else
				{
					this.nodes[0] = n1;
					this.nodes[1] = n3;
					this.nodes[2] = n2;
					this.nodes[3] = n4;
				}
			}
			else
			{
				this.nodes[0] = n1;
				this.nodes[1] = n2;
				this.nodes[2] = n3;
				this.nodes[3] = n4;
			}
		}
		protected MacroTetraeder(SerializationInfo info, StreamingContext context)
			:
			base(info, context)
		{
		}
		#endregion

		#region Properties
		public Int32[] BoundarySuperPolyInds
		{
			get
			{
				return this.boundarySuperPolyInds;
			}
		}
		#endregion
		#region Abstract Overloads
		/// <summary>
		/// Adds nothing beyond the base data; boundarySuperPolyInds is left out.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}
		/// <summary>
		/// Each of the six unordered node pairs appears exactly once. ClipByPlane relies on this
		/// order when it collects clipped edges.
		/// </summary>
		public override MacroSolidEdge[] GetEdges()
		{
			// 6 edges
			return new MacroSolidEdge[]
			{
				new MacroSolidEdge(this.nodes[0], this.nodes[1]),	//1
				new MacroSolidEdge(this.nodes[1], this.nodes[2]),	//2
				new MacroSolidEdge(this.nodes[2], this.nodes[0]),	//3
				new MacroSolidEdge(this.nodes[0], this.nodes[3]),	//4
				new MacroSolidEdge(this.nodes[1], this.nodes[3]),	//5
				new MacroSolidEdge(this.nodes[2], this.nodes[3])	//6
			};
		}
		/// <summary>
		/// Each face leaves out one node. Face 0 leaves out node 3, face 1 node 1, face 2 node 0
		/// and face 3 node 2. Every edge is walked in opposite directions by its two faces; for
		/// example 0→1 in face 0 and 1→0 in face 3, so the windings agree. Boundary face indices
		/// stored by SetBoundaryFaceInfos point into this array, so the order must not change.
		/// </summary>
		public override MacroSolidSurface[] GetFaces()
		{
			if (this.nodes == null)
			{
				return (new List<MacroSolidSurface>()).ToArray();
			}
			MacroSolidSurface[] surf = new MacroSolidSurface[]
			{
				new MacroSolidSurface(new Int32[3]),
				new MacroSolidSurface(new Int32[3]),
				new MacroSolidSurface(new Int32[3]),
				new MacroSolidSurface(new Int32[3])
			};
			for (Int32 i = 0; i < 4; i++)
			{
				surf[0].type = 0;
			}
			surf[0].indexList[0] = this.nodes[0];
			surf[0].indexList[1] = this.nodes[1];
			surf[0].indexList[2] = this.nodes[2];

			surf[1].indexList[0] = this.nodes[0];
			surf[1].indexList[1] = this.nodes[2];
			surf[1].indexList[2] = this.nodes[3];

			surf[2].indexList[0] = this.nodes[2];
			surf[2].indexList[1] = this.nodes[1];
			surf[2].indexList[2] = this.nodes[3];

			surf[3].indexList[0] = this.nodes[1];
			surf[3].indexList[1] = this.nodes[0];
			surf[3].indexList[2] = this.nodes[3];

			return surf;
		}
		/// <summary>
		/// Returns true when this.U() yields null. Otherwise it clears the node array and returns
		/// false, and macroSolid is always null.
		/// </summary>
		internal override System.Boolean L(out MacroSolid macroSolid)
		{
			macroSolid = null;
			MacroSolidSurface[] surf = this.U();
			if (surf == null)
			{
				return true;
			}
			this.nodes = null;
			return false;	// alles ok
		}
		/// <summary>
		/// Returns true as soon as any of the four nodes is flagged as an edge or corner node of
		/// the mesh.
		/// </summary>
		public override Boolean HasNodeOnBorderEdge(MacroMesh mesh)
		{
			foreach (Int32 ni in this.nodes)
			{
				if (mesh.coords[ni].IsOnEdge || mesh.coords[ni].IsOnCorner)
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// Same as HasNodeOnBorderEdge, but plane nodes also count.
		/// </summary>
		public override Boolean HasNodeOnBorderPlane(MacroMesh mesh)
		{
			foreach (Int32 ni in this.nodes)
			{
				if (mesh.coords[ni].IsOnPlane || mesh.coords[ni].IsOnEdge || mesh.coords[ni].IsOnCorner)
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// return the overall volume
		/// </summary>
		public override Double CalcVolume(MacroMesh mesh)
		{
			// Signed volume: one sixth of the triple product of the three edge vectors from node
			// 0. For nodes (0,0,0), (1,0,0), (0,1,0), (0,0,1) the product is ±1 and the result is
			// ±1/6. Swapping any two nodes flips the sign, so a reversed orientation gives a
			// negative value.
			Vector3 v1 = mesh.coords[this.nodes[1]].coord - mesh.coords[this.nodes[0]].coord;
			Vector3 v2 = mesh.coords[this.nodes[2]].coord - mesh.coords[this.nodes[0]].coord;
			Vector3 v3 = mesh.coords[this.nodes[3]].coord - mesh.coords[this.nodes[0]].coord;
			Double vol = Vector3.ScalarTripleProduct(v1, v2, v3) / 6;

			return vol;
		}
		private Boolean EdgeIntersectsRayInPlane(Plane pl,
			RayXYZ ray, Int32 ind1, Int32 ind2, MacroMesh mesh)
		{
			Vector3 c1 = mesh.coords[this.nodes[ind1]].coord;
			Vector3 c2 = mesh.coords[this.nodes[ind2]].coord;

			// Both edge endpoints must lie on the plane within the tolerance; otherwise the edge
			// cannot cross the ray inside that plane.
			if (Math.Abs(pl.GetDistance(c1)) > 10e-6)
			{
				return false;
			}
			if (Math.Abs(pl.GetDistance(c2)) > 10e-6)
			{
				return false;
			}

			// An edge that shares an endpoint with the ray, as judged by MeshGenerator3D.F, is not
			// treated as crossing it. This keeps touching at a common node from counting as an
			// intersection.
			if (MeshGenerator3D.F(c1, ray.P1))
			{
				return false;
			}
			if (MeshGenerator3D.F(c2, ray.P1))
			{
				return false;
			}
			if (MeshGenerator3D.F(c1, ray.P2))
			{
				return false;
			}
			if (MeshGenerator3D.F(c2, ray.P2))
			{
				return false;
			}

			// The same line test as EdgeIntersectsRay, with the same tolerances; a non-null point
			// means they cross.
			RayXYZ cray = new RayXYZ(true, c1, c2);
			Vector3 ip = RayXYZ.InterSectionTwoLinesNormalized(ray, cray, 1e-07, -1e-4);
			if (ip != null)
			{
				return true;
			}

			return false;
		}
		/// <returns>true if the ray intersects the edge, false else</returns>
		private Boolean EdgeIntersectsRay(RayXYZ ray, Int32 ind1, Int32 ind2, MacroMesh mesh)
		{
			// Builds the edge between local nodes ind1 and ind2. A non-null result from the
			// normalized two-line intersection, with tolerances 1e-07 and -1e-4, counts as a hit.
			RayXYZ cray = new RayXYZ(true, mesh.coords[this.nodes[ind1]].coord, mesh.coords[this.nodes[ind2]].coord);
			Vector3 ip = RayXYZ.InterSectionTwoLinesNormalized(ray, cray, 1e-07, -1e-4);
			if (ip != null)
			{
				return true;
			}

			return false;
		}
		/// <summary>
		/// A segment–triangle test in the Möller–Trumbore style. dir is the full segment vector, so
		/// a hit requires t in [0,1]. For triangle (0,0,0), (1,0,0), (0,1,0) with orig
		/// (0.25,0.25,1) and dir (0,0,-2), the steps give det=2, U=0.5, V=0.5 and t=0.5, so i
		/// becomes (0.25,0.25,0). The hit point is written into the fields of i.
		/// </summary>
		internal static Boolean IntersectRayTriangle(Vector3 v0, Vector3 v1, Vector3 v2, Vector3 orig, Vector3 dir, Vector3 i)
		{
			Double t = 0;
			Double U = 0;
			Double V = 0;
			Vector3 e1 = Vector3.Subtract(v1, v0);
			Vector3 e2 = Vector3.Subtract(v2, v0);
			Vector3 pvec = Vector3.CrossProduct(dir, e2);
			Double det = Vector3.DotProduct(e1, pvec);
			Vector3 tvec;

			// When det is negative, tvec and det are both negated. The bound checks below can then
			// compare against a positive det whatever the triangle's winding.
			if (det > 0)
			{
				tvec = Vector3.Subtract(orig, v0);
			}
			else
			{
				tvec = Vector3.Subtract(v0, orig);
				det = -det;
			}

			// A near-zero det means the segment runs parallel to the triangle's plane.
			if (det < 10e-11)
			{
				return false;
			}

			U = Vector3.DotProduct(pvec, tvec);
			// U and V are still scaled by det here. Requiring a small positive margin from 0 and
			// from det rejects hits on or next to the triangle's edges, so only hits strictly
			// inside the triangle pass.
			if ((U < 10e-9) || (U > det - 10e-9))
			{
				return false;
			}

			Vector3 qvec = Vector3.CrossProduct(tvec, e1);
			V = Vector3.DotProduct(dir, qvec);
			if ((V < 10e-9) || (U + V > det - 10e-9))
			{
				return false;
			}
			// t is tested against 0 and 1, so a hit behind the origin or beyond the end of the
			// segment does not count.
			t = Vector3.DotProduct(e2, qvec);
			Double fInvDet = 1 / det;
			t *= fInvDet;
			if ((t < 0) || (t > 1))
			{
				return false;
			}
			U *= fInvDet;
			V *= fInvDet;
			i.x = orig.x + dir.x * t;
			i.y = orig.y + dir.y * t;
			i.z = orig.z + dir.z * t;
			// A hit point that MeshGenerator3D.F matches to any triangle vertex is rejected, so
			// passing through a shared node is not a crossing.
			if (MeshGenerator3D.F(i, v0))
			{
				return false;
			}
			if (MeshGenerator3D.F(i, v1))
			{
				return false;
			}
			if (MeshGenerator3D.F(i, v2))
			{
				return false;
			}

			return true;
		}
		/// <summary>
		/// Only faces whose plane equals pl coefficient by coefficient, within tolerance, are
		/// examined. A face with the same plane but opposite A, B, C, D signs is therefore skipped.
		/// Each edge of a matching face, including the closing edge from the last vertex back to
		/// the first, is tested against the line from node n1 to node n2.
		/// </summary>
		internal Boolean LineIntersectsFaceEdgesInPlane(Plane pl, Int32 n1, Int32 n2, MacroMesh mesh)
		{
			MacroSolidSurface[] surfaces = this.GetFaces();
			RayXYZ cray = new RayXYZ(true, mesh.coords[n1].coord, mesh.coords[n2].coord);

			foreach (MacroSolidSurface surf in surfaces)
			{
				Plane stPl = surf.GetPlane(mesh);
				if (Math.Abs(stPl.A - pl.A) > 10e-6)
				{
					continue;
				}
				if (Math.Abs(stPl.B - pl.B) > 10e-6)
				{
					continue;
				}
				if (Math.Abs(stPl.C - pl.C) > 10e-6)
				{
					continue;
				}
				if (Math.Abs(stPl.D - pl.D) > 10e-6)
				{
					continue;
				}

				for (Int32 i = 0; i < surf.indexList.Length; i++)
				{
					Int32 ni = (i + 1) % surf.indexList.Length;
					RayXYZ ray = new RayXYZ(true, mesh.coords[surf.indexList[i]].coord, mesh.coords[surf.indexList[ni]].coord);
					Vector3 ip = RayXYZ.InterSectionTwoLinesNormalized(cray, ray, 1e-07, -1e-4);
					if (ip != null)
					{
						return true;
					}
				}
			}
			return false;
		}
		/// <summary>
		/// Tests the six tetrahedron edges, in the same order as GetEdges, against the given
		/// triangle, each edge taken as a segment. The first hit ends the search.
		/// </summary>
		internal Boolean TriangleIntersectsEdges(Vector3 v0, Vector3 v1, Vector3 v2, MacroMesh mesh)
		{
			if (this.EdgeIntersectsTriangle(0, 1, v0, v1, v2, mesh))
			{
				return true;
			}
			if (this.EdgeIntersectsTriangle(1, 2, v0, v1, v2, mesh))
			{
				return true;
			}
			if (this.EdgeIntersectsTriangle(2, 0, v0, v1, v2, mesh))
			{
				return true;
			}

			if (this.EdgeIntersectsTriangle(0, 3, v0, v1, v2, mesh))
			{
				return true;
			}
			if (this.EdgeIntersectsTriangle(1, 3, v0, v1, v2, mesh))
			{
				return true;
			}
			if (this.EdgeIntersectsTriangle(2, 3, v0, v1, v2, mesh))
			{
				return true;
			}
			return false;
		}
		private Boolean EdgeIntersectsTriangle(Int32 n1, Int32 n2, Vector3 v0, Vector3 v1, Vector3 v2, MacroMesh mesh)
		{
			// ray.End - ray.Org is the full edge vector, so IntersectRayTriangle counts only hits
			// between the two edge nodes.
			RayXYZ ray = new RayXYZ(true, mesh.coords[this.nodes[n1]].coord, mesh.coords[this.nodes[n2]].coord);
			Vector3 ip = new Vector3();
			if (MacroTetraeder.IntersectRayTriangle(v0, v1, v2,
				ray.Org, ray.End - ray.Org, ip))
			{
				return true;
			}
			return false;
		}
		/// <returns>true if the line intersects the tetrahedron, false else</returns>
		internal Boolean LineIntersects(Int32 ind1, Int32 ind2, MacroMesh mesh)
		{
			// Tests the segment between the two mesh nodes first against the six edges, then
			// against the four face triangles.
			RayXYZ cray = new RayXYZ(true, mesh.coords[ind1].coord, mesh.coords[ind2].coord);
			if (this.EdgeIntersectsRay(cray, 0, 1, mesh))
			{
				return true;
			}
			if (this.EdgeIntersectsRay(cray, 1, 2, mesh))
			{
				return true;
			}
			if (this.EdgeIntersectsRay(cray, 2, 0, mesh))
			{
				return true;
			}
			if (this.EdgeIntersectsRay(cray, 0, 3, mesh))
			{
				return true;
			}
			if (this.EdgeIntersectsRay(cray, 1, 3, mesh))
			{
				return true;
			}
			if (this.EdgeIntersectsRay(cray, 2, 3, mesh))
			{
				return true;
			}
			// These triangles have the same node sets as GetFaces but a different winding.
			// IntersectRayTriangle normalizes the sign of det, so winding does not affect the
			// result.
			Vector3 ip = new Vector3();
			Vector3 org = mesh.coords[ind1].coord;
			Vector3 dir = (mesh.coords[ind2].coord - mesh.coords[ind1].coord);
			if (IntersectRayTriangle(mesh.coords[this.nodes[0]].coord, mesh.coords[this.nodes[1]].coord, mesh.coords[this.nodes[2]].coord, org, dir, ip))
			{
				return true;
			}
			if (IntersectRayTriangle(mesh.coords[this.nodes[0]].coord, mesh.coords[this.nodes[1]].coord, mesh.coords[this.nodes[3]].coord, org, dir, ip))
			{
				return true;
			}
			if (IntersectRayTriangle(mesh.coords[this.nodes[1]].coord, mesh.coords[this.nodes[2]].coord, mesh.coords[this.nodes[3]].coord, org, dir, ip))
			{
				return true;
			}
			if (IntersectRayTriangle(mesh.coords[this.nodes[2]].coord, mesh.coords[this.nodes[0]].coord, mesh.coords[this.nodes[3]].coord, org, dir, ip))
			{
				return true;
			}
			return false;
		}
		/// <param name="nodeList">Knotenliste auf der Kante s(1,2)</param>
		public override System.Collections.Generic.List<MacroFemEle> Refine(int edgeN1, int edgeN2, System.Collections.Generic.List<int> nodeList)
		{
			try
			{
				if (nodeList.Count < 1)
				{
					return null;
				}
				List<MacroFemEle> list = new List<MacroFemEle>();

				Int32 indFirst1 = -1;
				Int32 indFirst2 = -1;
				for (Int32 i = 0; i < 4; i++)
				{
					if (this.nodes[i] == edgeN1)
					{
						indFirst1 = i;
					}
					if (this.nodes[i] == edgeN2)
					{
						indFirst2 = i;
					}
				}
				if ((indFirst1 < 0) || (indFirst2 < 0))
				{
					return null;
				}
				if (indFirst1 == indFirst2)
				{
					return null;
				}


				// Puts the two local positions in ascending order so that only six pairs need
				// handling below.
				if (indFirst2 < indFirst1)
				{
					int dummy = indFirst1;
					indFirst1 = indFirst2;
					indFirst2 = dummy;
				}

				Int32[] inds = null;

				// In each case inds[0] and inds[1] are the two ends of the split edge and inds[2],
				// inds[3] are the other two corners. For the pair (0,2) this gives inds {2,0,1,3},
				// so splitting starts from local node 2.
				if ((indFirst1 == 0) && (indFirst2 == 1))
				{
					inds = new Int32[] { 0, 1, 2, 3 };
				}
				else if ((indFirst1 == 1) && (indFirst2 == 2))
				{
					inds = new Int32[] { 1, 2, 0, 3 };
				}
				else if ((indFirst1 == 0) && (indFirst2 == 2))
				{
					inds = new Int32[] { 2, 0, 1, 3 };
				}
				else if ((indFirst1 == 0) && (indFirst2 == 3))
				{
					inds = new Int32[] { 0, 3, 2, 1 };
				}
				else if ((indFirst1 == 1) && (indFirst2 == 3))
				{
					inds = new Int32[] { 1, 3, 0, 2 };
				}
				else if ((indFirst1 == 2) && (indFirst2 == 3))
				{
					inds = new Int32[] { 3, 2, 1, 0 };
				}
				else
				{
					return null;
				}

				// With two or more split nodes, they are sorted by their projection onto the edge
				// direction, which orders them from the inds[0] end toward the inds[1] end. This
				// sort reorders the caller's nodeList in place. A single node needs no sort and no
				// mesh lookup.
				if (nodeList.Count > 1)
				{
					MacroMesh mesh = this.parent.ParentDetail.DataMacroMesh;
					Vector3 origPt = mesh.coords[this.nodes[inds[0]]].coord;
					Vector3 normDir = mesh.coords[this.nodes[inds[1]]].coord - origPt;

					Double[] dst = new Double[nodeList.Count];
					for (Int32 i = 0; i < dst.Length; i++)
					{
						Vector3 pt = mesh.coords[nodeList[i]].coord;
						dst[i] = Vector3.DotProduct(normDir, pt);
					}
					// sort
					Int32 maxIndex = dst.Length;
					// Shell sort with halving gaps, ascending by projection on the edge
					// direction; nodeList is permuted in step with dst so the node indices stay
					// paired with their distances.
					for (Int32 gap = maxIndex / 2; gap > 0; gap /= 2)
					{
						for (Int32 i = gap; i < maxIndex; ++i)
						{
							for (Int32 j = i - gap; j >= 0 && dst[j] > dst[j + gap]; j -= gap)
							{
								Int32 k = j + gap;
								Double tmpd = dst[j];
								dst[j] = dst[k];
								dst[k] = tmpd;

								Int32 tmpi = nodeList[j];
								nodeList[j] = nodeList[k];
								nodeList[k] = tmpi;
							}
						}
					}
				}


				// Example with sorted split nodes a, b on edge e0–e1 and opposite corners o2, o3:
				// this element becomes (e0, a, o2, o3), and the list gets (a, b, o2, o3) and (b,
				// e1, o2, o3). Every piece is built with checkDirection true, so each one gets the
				// consistent orientation again.
				MacroTetraeder newCurTet = new MacroTetraeder(
					this.parent, this.nodes[inds[0]], nodeList[0],
					this.nodes[inds[2]], this.nodes[inds[3]], true);

				for (Int32 i = 0; i < nodeList.Count; i++)
				{
					Int32 nr = i + 1;
					Int32 newNodeB = -1;
					if (nr >= nodeList.Count)
					{
						// last
						newNodeB = this.nodes[inds[1]];
					}
					else
					{
						newNodeB = nodeList[nr];
					}
					MacroTetraeder newTet = new MacroTetraeder(
						this.parent, nodeList[i], newNodeB,
						this.nodes[inds[2]], this.nodes[inds[3]], true);
					list.Add(newTet);
				}

				// Nodes are replaced only after every new piece has been built, so the inds
				// lookups above still see the original corners.
				this.nodes = newCurTet.nodes;
				return list;
			}
			catch
			{
			}
			return null;
		}
		/// <summary>
		/// Works on the faces from GetFaces; the modulo on j lets each face's loop include its
		/// closing edge.
		/// </summary>
		public override void GetColorLines(ISceneNode childVisuObject, Color4 color)
		{
			MacroMesh mesh = (((AECElement)this.parent).Parent as PsiDetail3DElement).DataMacroMesh;
			List<ColoredLine3> list = new List<ColoredLine3>();
			foreach (MacroSolidSurface msSurf in this.GetFaces())
			{
				for (Int32 j = 0; j < msSurf.indexList.Length; j++)
				{
					Int32 jj = (j + 1) % msSurf.indexList.Length;
					Vector3 bpt = mesh.coords[msSurf.indexList[j]].coord;
					Vector3 ept = mesh.coords[msSurf.indexList[jj]].coord;
					ColoredLine3 cl = null;
					foreach (ColoredLine3 cl2 in list)
					{
						if (MeshGenerator3D.F(cl2.Line.p1, ept))
							if (MeshGenerator3D.F(cl2.Line.p2, bpt))
							{
								cl = cl2;
								break;
							}
					}
					if (cl == null)
					{
						// line not exist
						MacroBaseEle.CreateColoredLine(bpt, ept, childVisuObject, color);
					}
				}
			}
		}
		/// <summary>
		/// Only faces for which mesh.L returns true are drawn. Each of them is drawn as a closed
		/// loop of three lines.
		/// </summary>
		public override void GetColorLinesOfBoundFaces(Boolean local, ISceneNode childVisuObject, Color4 color)
		{
			MacroMesh mesh = this.parent.ParentDetail.DataMacroMesh;
			MacroSolidSurface[] surfs = this.GetFaces();
			foreach (MacroSolidSurface msSurf in surfs)
			{
				if (mesh.L(msSurf))
				{
					for (Int32 j = 0; j < msSurf.indexList.Length; j++)
					{
						Int32 jj = (j + 1) % msSurf.indexList.Length;
						Vector3 bpt = mesh.coords[msSurf.indexList[j]].coord;
						Vector3 ept = mesh.coords[msSurf.indexList[jj]].coord;

						MacroBaseEle.CreateColoredLine(bpt, ept, childVisuObject, color);
					}
				}
			}
		}
		/// <returns>
		/// Returns the count of boundaries
		/// </returns>
		public override Int32 SetBoundaryFaceInfos(Brivelin.CyMath.Collections.Poly3ExList superEleFaces)
		{
			// Both boundary arrays are reset first, so an element with no qualifying face ends up
			// with null arrays and returns 0.
			MacroMesh mesh = this.parent.ParentDetail.DataMacroMesh;
			Boolean isOnBorder = false;
			this.boundaryFaceInds = null;
			this.boundarySuperPolyInds = null;

			MacroSolidSurface[] surfs = this.GetFaces();
			foreach (MacroSolidSurface msSurf in surfs)
			{
				if (mesh.L(msSurf))
				{
					isOnBorder = true;
					break;
				}
			}

			if (isOnBorder)
			{
				List<Int32> faceIndexes = new List<Int32>();
				List<Int32> polyIndexes = new List<Int32>();
				Int32 index = 0;
				// index counts every face, not only boundary faces, so the stored values are
				// positions in the GetFaces array. Example: if faces 1 and 3 qualify,
				// boundaryFaceInds becomes {1,3}, boundaryFaceFlags {0,0}, and the method returns
				// 2.
				foreach (MacroSolidSurface msSurf in surfs)
				{
					if (mesh.L(msSurf))
					{
						// Looks for a polygon in superEleFaces, within a tolerance of 5e-4, that
						// the face triangle lies on. A face is recorded only when
						// ValidateBoundNormals accepts that polygon. Its super polygon index comes
						// from the Poly3Ex held in the polygon's Tag.
						Poly3 pl =
							MacroBaseEle.IsTriangleOnPolyEx(
							mesh.coords[msSurf.indexList[0]].coord,
							mesh.coords[msSurf.indexList[1]].coord,
							mesh.coords[msSurf.indexList[2]].coord,
							superEleFaces, 5e-4);
						if (this.ValidateBoundNormals(pl, msSurf, mesh))
						{
							this.U(mesh, msSurf, pl);
							faceIndexes.Add(index);
							polyIndexes.Add(superEleFaces.IndexOf((Poly3Ex)pl.Tag));
						}
					}
					index++;
				}
				if (faceIndexes.Count > 0)
				{
					this.boundaryFaceInds = new Int32[faceIndexes.Count];
					for (Int32 i = 0; i < faceIndexes.Count; i++)
					{
						this.boundaryFaceInds[i] = faceIndexes[i];
					}

					// Flags start at zero with one entry per boundary face; SetBoundaryFaceFlags
					// sets their bits later.
					this.boundaryFaceFlags = new Byte[faceIndexes.Count];
					for (Int32 i = 0; i < faceIndexes.Count; i++)
					{
						this.boundaryFaceFlags[i] = 0;
					}
				}
				if (polyIndexes.Count > 0)
				{
					boundarySuperPolyInds = new Int32[polyIndexes.Count];
					for (Int32 i = 0; i < polyIndexes.Count; i++)
					{
						this.boundarySuperPolyInds[i] = polyIndexes[i];
					}
				}
			}
			return this.boundaryFaceInds == null ? 0 : this.boundaryFaceInds.Length;
		}
		public override void RemoveShortEdges(Int32 typ, MeshSuperElement meshEle)
		{
			this.RemoveShortEdgesBase(typ, this.GetFaces(), meshEle);
		}
		/// <summary>
		/// True only after SetBoundaryFaceInfos has recorded at least one boundary face.
		/// </summary>
		public override Boolean IsOnBoundary
		{
			get
			{
				return boundaryFaceInds != null && boundaryFaceInds.Length > 0 ? true : false;
			}
		}
		/// <summary>
		/// Works on the arrays from SetBoundaryFaceInfos, with entry i of the flags belonging to
		/// entry i of boundaryFaceInds. Every boundary face gets bit 2, and bit 1 is added when the
		/// face is judged a 3D face. Exceptions are swallowed, so flags set before a failure
		/// remain.
		/// </summary>
		public override void SetBoundaryFaceFlags()
		{
			try
			{
				if (this.boundaryFaceInds == null)
				{
					return;
				}
				if (this.boundaryFaceInds.Length < 1)
				{
					return;
				}
				MacroMesh mesh = this.parent.ParentDetail.DataMacroMesh;
				MacroSolidSurface[] surfaces = this.GetFaces();
				for (Int32 i = 0; i < this.boundaryFaceInds.Length; i++)
				{
					this.boundaryFaceFlags[i] |= 2;
					MacroSolidSurface bnSurf = surfaces[this.boundaryFaceInds[i]];

					Boolean is3dFace = true;
					Int32 neighBoundCount = 0;
					Int32 cornerCount = 0;
					Int32 edgeCount = 0;
					// An edge count is taken only for nodes that are not corners, so cornerCount +
					// edgeCount counts each node at most once.
					foreach (Int32 idx in bnSurf.indexList)
					{
						MeshNode mn = mesh.coords[idx];
						if (mn.IsNeigbourToSuperEle)
						{
							neighBoundCount++;
						}
						if (mn.IsOnCorner)
						{
							cornerCount++;
						}
						else
						{
							if (mn.IsOnEdge)
							{
								edgeCount++;
							}
						}
					}
					// A triangle has three nodes, so this branch runs only when all of them
					// neighbour a super element. Such a face counts as a 3D face again only if
					// every node is an edge or corner node and the probe point lies on no face of
					// any other super element.
					if (neighBoundCount >= 3)
					{
						is3dFace = false;
						// eventually the fuselage-nodes are determined wrong
						// so check if all nodes are edge of corner nodes
						if (cornerCount + edgeCount >= bnSurf.indexList.Length)
						{
							is3dFace = true;
							// The probe point weights the nodes 1/4, 1/4, 1/2. For nodes (0,0,0),
							// (2,0,0), (0,2,0) it is (0.5,1,0), which lies inside the triangle.
							Vector3 center = (
								(mesh.coords[bnSurf.indexList[0]].coord + mesh.coords[bnSurf.indexList[1]].coord) * 0.5
								+ mesh.coords[bnSurf.indexList[2]].coord) * 0.5;
							foreach (MeshSuperElement ele in this.parent.ParentDetail.mesh3D.gq)
							{
								if (ele.SuperEleRef.Equals(parent))
								{
									continue;
								}
								if (MacroBaseEle.IsPointOnPolyEx(center, ele.tmpFaces) != null)
								{
									is3dFace = false;
									break;
								}
							}
						}
					}
					if (is3dFace)
					{
						boundaryFaceFlags[i] |= 1;
					}
				}
			}
			catch{}
		}
		/// <summary>
		/// Returns an empty list when there are no boundary faces or when an exception occurs. A
		/// face is kept only when FlagSet.AnyFlagsSet finds bit 1 in what this.U returns for its
		/// face index, and mesh.adg builds the polygon from it.
		/// </summary>
		public override List<Poly3> GetBoundaryFacePolys()
		{
			try
			{
				List<Poly3> pl = new List<Poly3>();
				if (this.boundaryFaceInds == null)
				{
					return pl;
				}
				if (this.boundaryFaceInds.Length < 1)
				{
					return pl;
				}
				MacroMesh mesh = this.parent.ParentDetail.DataMacroMesh;
				MacroSolidSurface[] surfaces = this.GetFaces();
				foreach (Int32 idx in this.boundaryFaceInds)
				{
					MacroSolidSurface bnSurf = surfaces[idx];
					if (FlagSet.AnyFlagsSet(this.U(idx), (Byte)1))
					{
						pl.Add(mesh.adg(bnSurf));
					}
				}
				return pl;
			}
			catch
			{
				return new List<Poly3>();
			}
		}
		/// <summary>
		/// Searches the boundary surfaces of the other elements in the parent's list. A surface is
		/// considered only if MacroBaseEle.U accepts the pair of planes, and the first surface that
		/// shares an edge with this surface in either direction is returned. In the result, si1/si2
		/// and li1/li2 are positions in the two surfaces' index lists. Null is returned when this
		/// surface has no plane or nothing matches.
		/// </summary>
		private SurfaceEdgeLink FindNeighbourSurfaceEdge(MacroMesh mesh, MacroSolidSurface surface)
		{
			Plane pl = surface.GetPlane(mesh);
			if (pl == null)
			{
				return null;
			}
			foreach (MacroBaseEle ele in this.parent.MeshMacroEleList)
			{
				if (ele.Equals(this))
				{
					continue;
				}
				foreach (MacroSolidSurface surface2 in ele.GetBoundarySurfaces())
				{
					Plane pl2 = surface2.GetPlane(mesh);
					if (pl2 == null)
					{
						continue;
					}
					if (!MacroBaseEle.U(pl, pl2))
					{
						continue;
					}
					for (Int32 i = 0; i < surface.indexList.Length; i++)
					{
						Int32 ii = (i + 1) % surface.indexList.Length;

						for (Int32 j = 0; j < surface2.indexList.Length; j++)
						{
							Int32 jj = (j + 1) % surface2.indexList.Length;
							if ((surface.indexList[i] == surface2.indexList[jj]
								&& surface.indexList[ii] == surface2.indexList[j])
								||
								(surface.indexList[i] == surface2.indexList[j]
								&& surface.indexList[ii] == surface2.indexList[jj]))
							{
								return new SurfaceEdgeLink(surface2, i, ii, j, jj);
							}
						}
					}
				}
			}
			return null;
		}
		/// <summary>
		/// Like FindNeighbourSurfaceEdge, except that the edge is given by the node indices i1 and
		/// i2, and those node indices, not positions, go into si1 and si2. A candidate whose index
		/// list equals this surface's position by position is skipped. A rotated copy of the same
		/// nodes does not count as equal.
		/// </summary>
		private SurfaceEdgeLink FindNeighbourBoundaryEdge(MacroMesh mesh, MacroSolidSurface surface, Int32 i1, Int32 i2)
		{
			Plane pl = surface.GetPlane(mesh);
			if (pl == null)
			{
				return null;
			}
			foreach (MacroBaseEle ele in this.parent.MeshMacroEleList)
			{
				if (ele.Equals(this))
				{
					continue;
				}
				foreach (MacroSolidSurface surface2 in ele.GetBoundarySurfaces())
				{
					Plane pl2 = surface2.GetPlane(mesh);
					if (pl2 == null)
					{
						continue;
					}
					if (!MacroBaseEle.U(pl, pl2))
					{
						continue;
					}
					for (Int32 j = 0; j < surface2.indexList.Length; j++)
					{
						Int32 jj = (j + 1) % surface2.indexList.Length;
						if ((i1 == surface2.indexList[jj]
							&& i2 == surface2.indexList[j])
							||
							(i1 == surface2.indexList[j]
							&& i2 == surface2.indexList[jj]))
						{
							// is identical
							Int32 ident = 0;
							if (surface.indexList.Length == surface2.indexList.Length)
							{
								for (Int32 jn = 0; jn < surface.indexList.Length; jn++)
								{
									if (surface.indexList[jn] == surface2.indexList[jn])
									{
										ident++;
									}
								}
							}
							if (ident != surface.indexList.Length)
							{
								return new SurfaceEdgeLink(surface2, i1, i2, j, jj);
							}
						}
					}
				}
			}
			return null;
		}
		private SurfaceEdgeLink FindNeighbourFaceEdge(MacroMesh mesh, MacroSolidSurface surface, Int32 i1, Int32 i2)
		{
			Plane pl = surface.GetPlane(mesh);
			if (pl == null)
			{
				return null;
			}
			foreach (MacroBaseEle ele in this.parent.MeshMacroEleList)
			{
				if (ele.Equals(this))
				{
					continue;
				}
				// Searches every face of the other elements, not only their boundary surfaces.
				// Here the plane test runs after the edge match, but otherwise the rules are those
				// of FindNeighbourBoundaryEdge.
				foreach (MacroSolidSurface surface2 in ele.GetFaces())
				{
					Plane pl2 = surface2.GetPlane(mesh);
					if (pl2 == null)
					{
						continue;
					}
					for (Int32 j = 0; j < surface2.indexList.Length; j++)
					{
						Int32 jj = (j + 1) % surface2.indexList.Length;
						if ((i1 == surface2.indexList[jj]
							&& i2 == surface2.indexList[j])
							||
							(i1 == surface2.indexList[j]
							&& i2 == surface2.indexList[jj]))
						{
							// is identical
							Int32 ident = 0;
							if (surface.indexList.Length == surface2.indexList.Length)
							{
								for (Int32 jn = 0; jn < surface.indexList.Length; jn++)
								{
									if (surface.indexList[jn] == surface2.indexList[jn])
									{
										ident++;
									}
								}
							}
							if (ident != surface.indexList.Length)
							{
								if (MacroBaseEle.U(pl, pl2))
								{
									return new SurfaceEdgeLink(surface2, i1, i2, j, jj);
								}
							}
						}
					}
				}
			}
			return null;
		}
		/// <summary>
		/// Collects every match, not just the first. Only edges walked in opposite directions
		/// count: node i→ii here must equal jj→j in the other surface.
		/// </summary>
		private List<SurfaceEdgeLink> FindOppositeBoundaryEdges(MacroMesh mesh, MacroSolidSurface surface)
		{
			List<SurfaceEdgeLink> xlls = new List<SurfaceEdgeLink>();
			Plane pl = surface.GetPlane(mesh);
			foreach (MacroBaseEle ele in this.parent.MeshMacroEleList)
			{
				if (ele.Equals(this))
				{
					continue;
				}
				foreach (MacroSolidSurface surface2 in ele.GetBoundarySurfaces())
				{
					if (surface.Equals(surface2))
					{
						continue;
					}
					Plane pl2 = surface2.GetPlane(mesh);
					if (!MacroBaseEle.U(pl, pl2))
					{
						continue;
					}
					for (Int32 i = 0; i < surface.indexList.Length; i++)
					{
						Int32 ii = (i + 1) % surface.indexList.Length;

						for (Int32 j = 0; j < surface2.indexList.Length; j++)
						{
							Int32 jj = (j + 1) % surface2.indexList.Length;
							if ((surface.indexList[i] == surface2.indexList[jj]
								&& surface.indexList[ii] == surface2.indexList[j]))
							{
								xlls.Add(new SurfaceEdgeLink(surface2, i, ii, j, jj));
							}
						}
					}
				}
			}
			return xlls;
		}
		/// <summary>
		/// boundFaceIndex is a position in the boundary arrays, not a face number from 0 to 3. With
		/// {5,2} stored, index 1 returns 2 and index 2 returns -1, as does any call before
		/// SetBoundaryFaceInfos has recorded faces.
		/// </summary>
		public override Int32 GetBoundarySuperElementPolyIndex(Int32 boundFaceIndex)
		{
			if (this.boundarySuperPolyInds == null)
			{
				return -1;
			}
			if (boundFaceIndex >= 0 && boundFaceIndex < this.boundarySuperPolyInds.Length)
			{
				return this.boundarySuperPolyInds[boundFaceIndex];
			}
			return -1;
		}
		public override Solid GetVisuSolid(ref Vector3 center)
		{
			MacroSolidSurface[] surface = this.GetFaces();
			// mesh
			MacroMesh mesh = this.parent.ParentDetail.DataMacroMesh;
			// If any two corner nodes are the same index, the tetrahedron is degenerate; an empty
			// Solid is returned and center is left unchanged.
			if (this.nodes[0] == this.nodes[1] || this.nodes[1] == this.nodes[2] || this.nodes[2] == this.nodes[0])
			{
				return new Solid();
			}
			if (this.nodes[0] == this.nodes[3] || this.nodes[1] == this.nodes[3] || this.nodes[2] == this.nodes[3])
			{
				return new Solid();
			}
			Solid sol = this.U(mesh, surface, ref center);
			// CalcCenter runs after this.U, so its result replaces whatever that call wrote into
			// center.
			center = CalcCenter(mesh, surface);
			return sol;
		}
		public override String GetFileStringTyp1(Int64 iEle, Int64 iMaterial)
		{
			// The format template comes from A.HXL.L. Node indices are written plus one, so the
			// output numbers nodes from 1.
			return String.Format(A.HXL.L(27945), iEle, iMaterial, this.nodes[0] + 1, this.nodes[1] + 1, this.nodes[2] + 1, this.nodes[3] + 1, this.U(0), this.U(1), this.U(2), this.U(3));
		}
		/// <summary>
		/// Intersects the plane with the six edges. Three cut edges give one triangle; four give a
		/// quadrilateral that is split into two triangles. Any other count gives an empty list, and
		/// an exception gives null. Each clipped surface stores cut edges with the positions along
		/// them, not coordinates.
		/// </summary>
		internal List<MacroSolidClippedSurface> ClipByPlane(MacroMesh mesh, Plane pl)
		{
			try
			{
				List<MacroSolidClippedSurface> surfaces = new List<MacroSolidClippedSurface>();
				MacroSolidEdge[] edges = this.GetEdges();
				List<Vector3> clippedNodes = new List<Vector3>();
				List<MacroSolidEdge> clippedEdges = new List<MacroSolidEdge>();
				List<Double> lambdaValues = new List<Double>();
				// plane of clippedges
				PlanePN pnpl = new PlanePN(pl.Normal * pl.D, pl.Normal);

				foreach (MacroSolidEdge me in edges)
				{
					RayXYZ ray = new RayXYZ(true,
						mesh.coords[me.n1].coord, mesh.coords[me.n2].coord);
					Vector3 iP = ray.InterSection(pnpl);
					if (iP != null)
					{
						// exact clip point
						Int32 index = -1;
						// When the plane passes through a corner, the edges meeting there all
						// yield the same point. Points within 1e-8 on every axis are merged, so
						// only the first edge that reaches such a point is kept.
						foreach (Vector3 cP in clippedNodes)
						{
							if (Math.Abs(cP.x - iP.x) < 1e-8)
							{
								if (Math.Abs(cP.y - iP.y) < 1e-8)
								{
									if (Math.Abs(cP.z - iP.z) < 1e-8)
									{
										index = clippedNodes.IndexOf(cP);
										break;
									}
								}
							}
						}
						if (index < 0)
						{
							// The position along the edge must lie between 0 and the edge length
							// ray.Dir.Length, within a small tolerance. Hits on the infinite line
							// beyond either edge node are dropped.
							Double lambda = Vector3.GetLambdaPlumb(ray.Org, ray.End, iP);
							if ((lambda > -(10e-5)) && (lambda < ray.Dir.Length + (10e-5)))
							{
								clippedNodes.Add(iP);
								clippedEdges.Add(me);
								lambdaValues.Add(lambda);
							}
						}
					}
				}
				if (clippedEdges.Count == 3)
				{
					// triangle
					MacroSolidEdge[] mes = clippedEdges.ToArray();
					MacroSolidClippedSurface mcscc = new MacroSolidClippedSurface(lambdaValues.ToArray(), mes);
					surfaces.Add(mcscc);
				}
				else 
				{
					if (clippedEdges.Count == 4)
					{
						// parralelogramm
						RayXYZ ray = new RayXYZ(true,
							clippedNodes[0], clippedNodes[3]);
						RayXYZ ray2 = new RayXYZ(true,
							clippedNodes[1], clippedNodes[2]);

						// If the segments between clipped points 0–3 and 1–2 cross, those are the
						// quadrilateral's diagonals. It is then split along 1–2 into (0,1,2) and
						// (1,3,2).
						Vector3 iP = RayXYZ.InterSectionTwoLines(ray, ray2, 1e-08, 1e-04);
						if (iP != null)
						{
							MacroSolidEdge[] med1 = new MacroSolidEdge[]{
							clippedEdges[0],
							clippedEdges[1],
							clippedEdges[2]};
							MacroSolidClippedSurface mcscc = new MacroSolidClippedSurface(
								new Double[] { lambdaValues[0], lambdaValues[1], lambdaValues[2] }, med1);
							surfaces.Add(mcscc);

							MacroSolidEdge[] med2 = new MacroSolidEdge[]{
							clippedEdges[1],
							clippedEdges[3],
							clippedEdges[2]};
							MacroSolidClippedSurface mcscc2 = new MacroSolidClippedSurface(
								new Double[] { lambdaValues[1], lambdaValues[3], lambdaValues[2] }, med2);
							surfaces.Add(mcscc2);
						}
						else
						{
							RayXYZ ray3 = new RayXYZ(true,
								clippedNodes[0], clippedNodes[3]);
							RayXYZ ray4 = new RayXYZ(true,
								clippedNodes[1], clippedNodes[2]);

							Vector3 iP2 = RayXYZ.InterSectionTwoLines(ray3, ray4, 1e-08, 1e-04);
							if (iP2 != null)
							{
								MacroSolidEdge[] med1 = new MacroSolidEdge[]{
								clippedEdges[0],
								clippedEdges[1],
								clippedEdges[2]};
								MacroSolidClippedSurface mcscc = new MacroSolidClippedSurface(
									new Double[] { lambdaValues[0], lambdaValues[1], lambdaValues[2] }, med1);
								surfaces.Add(mcscc);

								MacroSolidEdge[] med2 = new MacroSolidEdge[]{
								clippedEdges[0],
								clippedEdges[3],
								clippedEdges[1]};
								MacroSolidClippedSurface mcscc2 = new MacroSolidClippedSurface(
									new Double[] { lambdaValues[0], lambdaValues[3], lambdaValues[1] }, med2);
								surfaces.Add(mcscc2);
							}
							else
							{
								// Here the split is into (0,1,2) and (0,2,3), which share clipped
								// points 0 and 2.
								MacroSolidEdge[] med1 = new MacroSolidEdge[]{
								clippedEdges[0],
								clippedEdges[1],
								clippedEdges[2]};
								MacroSolidClippedSurface mcscc = new MacroSolidClippedSurface(
									new Double[] { lambdaValues[0], lambdaValues[1], lambdaValues[2] }, med1);
								surfaces.Add(mcscc);

								MacroSolidEdge[] med2 = new MacroSolidEdge[]{
								clippedEdges[0],
								clippedEdges[2],
								clippedEdges[3]};
								MacroSolidClippedSurface mcscc2 = new MacroSolidClippedSurface(
									new Double[] { lambdaValues[0], lambdaValues[2], lambdaValues[3] }, med2);
								surfaces.Add(mcscc2);
							}
						}
					}
				}

				return surfaces;
			}
			catch
			{
			}
			return null;
		}
		/// <summary>
		/// Returns null without clipping when this.V rejects the plane; otherwise returns the
		/// result of ClipByPlane.
		/// </summary>
		internal override System.Collections.Generic.List<MacroSolidClippedSurface> F(MacroMesh mesh, Plane pl)
		{
			if (this.V(mesh, pl) == false)
			{
				return null;
			}
			return this.ClipByPlane(mesh, pl);
		}
		#endregion

		#region Logic
		#region Nested Type: SurfaceEdgeLink
		/// <summary>
		/// Result of the neighbour-edge searches. surface is the other surface, and li1/li2 are
		/// positions in its index list, with li2 equal to (li1+1) modulo its length. Depending on
		/// the search, si1/si2 hold either positions in this element's surface or the two node
		/// indices of the edge.
		/// </summary>
		internal class SurfaceEdgeLink
		{
			public MacroSolidSurface surface;
			public Int32 si1;
			public Int32 si2;
			public Int32 li1;
			public Int32 li2;

			public SurfaceEdgeLink(MacroSolidSurface surface, Int32 si1, Int32 si2, Int32 li1, Int32 li2)
			{
				this.surface = surface;
				this.si1 = si1;
				this.si2 = si2;
				this.li1 = li1;
				this.li2 = li2;
			}
		}
		#endregion
		#endregion
	}
}
