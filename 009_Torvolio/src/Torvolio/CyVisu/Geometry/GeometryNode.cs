using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Geometry
{
	/// <summary>
	///  Base class for geometric scene graph nodes. A GeometryNode consists of
	///  vertices and faces plus the graphics attributes (material, textures,
	///  state). Vertices contain position, normal and texture coordinates. Faces are
	///  triangles with counterclockwise ordered vertices.
	/// </summary>
	[Serializable]
	public class GeometryNode : SceneNode, IGeometryNode, IDisplayList
	{
		/// <summary>
		///  This event is invoked while the face indices are validated against the
		///  merged vertex set.
		/// </summary>
		public EventHandler ValidatingFaces;

		// Object bounds, in local coordinates.
		private IBounds localBounds;

		// Pointer to object material.
		private IMaterial material;

		// Vertices
		private bool attention;
		private VertexArray vertices;
		private VertexArray snipVertices;
		private Poly3Ex polyline;

		// Faces
		private int faceCount;
		private int[] faces;
		private int edgeCount;
		private VertexEdge[] edges;
		private float[] faceNormals;

		#region Public Base Class Member Accessors

		/// <summary>  Gets the local bounding box.</summary>
		public override IBounds LocalBounds
		{
			get { return localBounds; }
		}

		/// <summary>  Gets a value indicating if the node can be drawn.</summary>
		/// <remarks>  Derived classes implement this method to specify whether or not they can
		///  be drawn. An empty geometry returns false, all others true.</remarks>
		public override bool Drawable
		{
			get { return (!localBounds.Empty); }
		}

		/// <summary>  Gets the display list.</summary>
		public override IDisplayList DisplayList { get { return this; } }

		/// <summary>  Copies the data of a scene graph node to this one.</summary>
		///  <param name='sourceNode'>The node to copy from.</param>
		///  <param name='cloneMaterials'>Set to true, to clone materials.</param>
		///  <param name='cloneTextures'>Set to true, to clone textures.</param>
		public override void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			// sourceNode type check
			if (!(sourceNode is GeometryNode))
				throw new BaseInvalidOperationException("sourceNode");

			// base object
			base.CopyFrom(sourceNode, cloneMaterials, cloneTextures);

			// free references to current objects
			if (material != null)
				material.ReferenceCount--;

			// Vertices may be replaced by a clone below, but the current array is cleared first.
			// That array may be shared with whatever copied it through the Vertices accessor.
			vertices.Clear();
			snipVertices.Reset();
			polyline = null;
			edges = null;
			edgeCount = 0;
			faceNormals = null;

			var source = sourceNode as GeometryNode;

			// copy the geometric data
			localBounds.CopyValuesFrom(source.localBounds);
			vertices = source.vertices.Clone();
			faceCount = source.faceCount;
			if (faceCount > 0)
			{
				faces = new int[faceCount * 3];
				faceNormals = new float[faceCount * 3];
				// Only faceCount * 3 entries are copied, so the new buffers have no spare
				// capacity. The next AddFaceToBuffers call grows them.
				Array.Copy(source.faces, 0, faces, 0, faceCount * 3);
				Array.Copy(source.faceNormals, 0, faceNormals, 0, faceCount * 3);
			}
			edgeCount = source.edgeCount;
			if (edgeCount != 0)
			{
				edges = new VertexEdge[edgeCount];
				Array.Copy(source.edges, 0, edges, 0, edgeCount);
			}
			attention = source.attention;

			// copy the material
			if (cloneMaterials)
				material = sourceNode.Material.Clone(cloneTextures);
			else
				material = sourceNode.Material;
			// Each node holds one reference on its material. The count is released above and taken
			// again for the new material.
			material.ReferenceCount++;
		}

		/// <summary>
		///  Returns information about the border of a face.
		///  </summary>
		///  <param name="face">Face index.</param>
		///  <param name="aSharp">Indicates if 'a' edge is sharp</param>
		///  <param name="bSharp">Indicates if 'b' edge is sharp</param>
		///  <param name="cSharp">Indicates if 'c' edge is sharp</param>
		public override void GetFaceBorderInfo(int face, out bool aSharp, out bool bSharp, out bool cSharp)
		{
			aSharp = bSharp = cSharp = true;

			// cleanup state
			if (attention)
				ValidateVertices();

			// edge data
			if (edges == null)
				ValidateEdges();

			// sanity
			if (edges == null || edgeCount == 0)
				return;

			// Any failure in the lookup leaves the remaining edges marked sharp.
			try
			{
				// get the vertex indices
				int index = face * 3;

				// create an edge
				VertexEdge edge = new();

				// search for the edges of the face
				var fedge = new VertexEdgeComparer();
				for (int i = 0; i < 3; i++)
				{
					int v1 = faces[index + i];
					int v2 = faces[index + (i + 1) % 3];
					// Edges are stored with v1 <= v2, so the search key must be normalised the
					// same way, otherwise BinarySearch misses.
					edge.v1 = Math.Min(v1, v2);
					edge.v2 = Math.Max(v1, v2);

					// binary search in the edge list
					int idx = Array.BinarySearch(edges, edge, fedge);
					// Only edges with two faces can be smooth. Border edges and edges that are not
					// found keep the default of sharp.
					if (idx >= 0 && edges[idx].f1 >= 0 && edges[idx].f2 >= 0)
					{
						// get the sharpness
						double dot = Math.Abs(edges[idx].dot);
						// The edge is smooth when |cos| lies within 0.0001 of 1. For example dot
						// 0.99995 gives 1 - 0.99995 = 0.00005, so the edge is not sharp.
						if (!(1.0 - dot > 0.0001))
						{
							switch (i)
							{
								case 0:
									aSharp = false;
									break;

								case 1:
									bSharp = false;
									break;

								case 2:
									cSharp = false;
									break;
							}
						}
					}
				}
			}
			catch { }
		}

		#endregion Public Base Class Member Accessors

		#region Public Member Functions and Members

		/// <summary>  Removes all geometry and sets the object to the empty state.</summary>
		public virtual void ClearGeometry()
		{
			localBounds.Reset();

			vertices.Clear();
			snipVertices.Reset();
			faceCount = 0;
			faces = null;
			edgeCount = 0;
			edges = null;
			faceNormals = null;
			attention = false;

			foreach (IRenderer renderer in SceneManager.Renderers)
				renderer.ObjectRemovedFromSceneGraph(null);
		}

		/// <summary>  Adds a vertex to the current polygon.</summary>
		/// <param name="vtx">Vertex.</param>
		public void AddVertex(Vertex3 vtx)
		{
			if (vtx == null)
				throw new BaseArgumentNullException("vtx");

			AddVertex(vtx.Position.x, vtx.Position.y, vtx.Position.z, vtx.Normal.x, vtx.Normal.y, vtx.Normal.z, vtx.TextureCoordinate.x, vtx.TextureCoordinate.y);
		}

		/// <summary>  Adds a vertex to the current polygon.</summary>
		/// <param name="vtx">Vertex position.</param>
		/// <param name="tex">Texture coordinates.</param>
		public virtual void AddVertex(Vector3 vtx, Vector2 tex)
		{
			if (vtx == null)
				throw new BaseArgumentNullException("vtx");

			if (tex == null)
				throw new BaseArgumentNullException("tex");

			AddVertex(vtx.x, vtx.y, vtx.z, 0, 0, 0, tex.x, tex.y);
		}

		/// <summary>  Adds a vertex to the current polygon.</summary>
		/// <param name="vtx">Vertex position.</param>
		/// <param name="nrm">Vertex normal.</param>
		/// <param name="tex">Texture coordinates.</param>
		public virtual void AddVertex(Vector3 vtx, Vector3 nrm, Vector2 tex)
		{
			if (vtx == null)
				throw new BaseArgumentNullException("vtx");

			if (nrm == null)
				throw new BaseArgumentNullException("nrm");

			if (tex == null)
				throw new BaseArgumentNullException("tex");

			AddVertex(vtx.x, vtx.y, vtx.z, nrm.x, nrm.y, nrm.z, tex.x, tex.y);
		}

		/// <summary>  Adds a vertex to the current polygon.</summary>
		/// <param name="x">Vertex position x.</param>
		/// <param name="y">Vertex position y.</param>
		/// <param name="z">Vertex position z.</param>
		/// <param name="u">Vertex texture coordinate u.</param>
		/// <param name="v">Vertex texture coordinate v.</param>
		public virtual void AddVertex(double x, double y, double z, double u, double v) => AddVertex(x, y, z, 0, 0, 0, u, v);

		/// <summary>  Adds a vertex to the current polygon.</summary>
		/// <param name="x">Vertex position x.</param>
		/// <param name="y">Vertex position y.</param>
		/// <param name="z">Vertex position z.</param>
		/// <param name="nx">Vertex normal x.</param>
		/// <param name="ny">Vertex normal y.</param>
		/// <param name="nz">Vertex normal z.</param>
		/// <param name="u">Vertex texture coordinate u.</param>
		/// <param name="v">Vertex texture coordinate v.</param>
		public virtual void AddVertex(double x, double y, double z, double nx, double ny, double nz, double u, double v)
		{
			// normalize normal...
			double l = Math.Sqrt(nx * nx + ny * ny + nz * nz);
			// A zero normal is left at zero instead of being divided by zero. AddFace later
			// replaces it with the face normal.
			if (l < double.Epsilon)
				l = 1.0;

			// NaN-check texture coordinates
			if (double.IsNaN(u) || double.IsNegativeInfinity(u) || double.IsPositiveInfinity(u))
				u = 0.0;

			if (double.IsNaN(v) || double.IsNegativeInfinity(v) || double.IsPositiveInfinity(v))
				v = 0.0;

			// make the vertex and store it
			Vertex vtx;
			vtx.u = u;
			vtx.v = v;
			vtx.nx = nx / l;
			vtx.ny = ny / l;
			vtx.nz = nz / l;
			vtx.x = x;
			vtx.y = y;
			vtx.z = z;
			snipVertices.Add(ref vtx);

			// also add the point to polyline
			if (polyline == null)
				polyline = new Poly3Ex();

			if (polyline.ContourCount < 1)
				polyline.Contours.Add(new Poly3());

			polyline.Contours[0].Points.Add(new Vector3(x, y, z));
		}

		/// <summary>  Adds a vertex to the current polygon.</summary>
		/// <param name="x">Vertex position x.</param>
		/// <param name="y">Vertex position y.</param>
		/// <param name="z">Vertex position z.</param>
		/// <param name="nx">Vertex normal x.</param>
		/// <param name="ny">Vertex normal y.</param>
		/// <param name="nz">Vertex normal z.</param>
		/// <param name="u">Vertex texture coordinate u.</param>
		/// <param name="v">Vertex texture coordinate v.</param>
		public virtual void AddVertex2(double x, double y, double z, double nx, double ny, double nz, double u, double v) => AddVertex(x, y, z, nx, ny, nz, u, v);

		/// <summary>  Adds a hole vertex to the current polygon.</summary>
		/// <param name="HoleIdx">Optional hole index, marks the index of the hole to add this vertex to.</param>
		/// <param name="vtx">Vertex position.</param>
		/// <param name="tex">Texture coordinates.</param>
		public void AddHoleVertex(int HoleIdx, Vector3 vtx, Vector2 tex)
		{
			if (vtx == null)
				throw new BaseArgumentNullException("vtx");

			if (tex == null)
				throw new BaseArgumentNullException("tex");

			AddHoleVertex(HoleIdx, vtx.x, vtx.y, vtx.z, 0, 0, 0, tex.x, tex.y);
		}

		/// <summary>  Adds a hole vertex to the current polygon.</summary>
		/// <param name="HoleIdx">Optional hole index, marks the index of the hole to add this vertex to.</param>
		/// <param name="vtx">Vertex position.</param>
		/// <param name="nrm">Vertex normal.</param>
		/// <param name="tex">Texture coordinates.</param>
		public virtual void AddHoleVertex(int HoleIdx, Vector3 vtx, Vector3 nrm, Vector2 tex)
		{
			if (vtx == null)
				throw new BaseArgumentNullException("vtx");

			if (nrm == null)
				throw new BaseArgumentNullException("nrm");

			if (tex == null)
				throw new BaseArgumentNullException("tex");

			AddHoleVertex(HoleIdx, vtx.x, vtx.y, vtx.z, nrm.x, nrm.y, nrm.z, tex.x, tex.y);
		}

		/// <summary>  Adds a hole vertex to the current polygon.</summary>
		/// <param name="HoleIdx">Optional hole index, marks the index of the hole to add this vertex to.</param>
		/// <param name="x">Vertex position x.</param>
		/// <param name="y">Vertex position y.</param>
		/// <param name="z">Vertex position z.</param>
		/// <param name="u">Vertex texture coordinate u.</param>
		/// <param name="v">Vertex texture coordinate v.</param>
		public virtual void AddHoleVertex(int HoleIdx, double x, double y, double z, double u, double v) => AddHoleVertex(HoleIdx, x, y, z, 0, 0, 0, u, v);

		/// <summary>  Adds a hole vertex to the current polygon.</summary>
		/// <param name="HoleIdx">Optional hole index, marks the index of the hole to add this vertex to.</param>
		/// <param name="x">Vertex position x.</param>
		/// <param name="y">Vertex position y.</param>
		/// <param name="z">Vertex position z.</param>
		/// <param name="nx">Vertex normal x.</param>
		/// <param name="ny">Vertex normal y.</param>
		/// <param name="nz">Vertex normal z.</param>
		/// <param name="u">Vertex texture coordinate u.</param>
		/// <param name="v">Vertex texture coordinate v.</param>
		public virtual void AddHoleVertex(int HoleIdx, double x, double y, double z, double nx, double ny, double nz, double u, double v)
		{
			if (HoleIdx < 0)
				throw new BaseArgumentOutOfRangeException("HoleIdx");

			// normalize normal...
			double l = Math.Sqrt(nx * nx + ny * ny + nz * nz);
			// Uses a threshold of 1e-8, whereas AddVertex uses double.Epsilon.
			if (l < 1e-8)
				l = 1.0;

			// NaN-check texture coordinates
			if (double.IsNaN(u) || double.IsNegativeInfinity(u) || double.IsPositiveInfinity(u))
				u = 0.0;

			if (double.IsNaN(v) || double.IsNegativeInfinity(v) || double.IsPositiveInfinity(v))
				v = 0.0;

			// make the vertex and store it
			Vertex vtx;
			vtx.u = u;
			vtx.v = v;
			vtx.nx = nx / l;
			vtx.ny = ny / l;
			vtx.nz = nz / l;
			vtx.x = x;
			vtx.y = y;
			vtx.z = z;
			snipVertices.Add(ref vtx);

			// adjust hole index
			HoleIdx += 1;

			// also add the point to polyline
			if (polyline == null)
				polyline = new Poly3Ex();

			if (polyline.ContourCount < 1)
				polyline.Contours.Add(new Poly3());

			if (polyline.ContourCount <= HoleIdx)
			{
				while (polyline.ContourCount <= HoleIdx)
					polyline.Contours.Add(new Poly3());
			}

			polyline.Contours[HoleIdx].Points.Add(new Vector3(x, y, z));
		}

		/// <summary>  Adds a hole vertex to the current polygon.</summary>
		/// <param name="HoleIdx">Optional hole index, marks the index of the hole to add this vertex to.</param>
		/// <param name="x">Vertex position x.</param>
		/// <param name="y">Vertex position y.</param>
		/// <param name="z">Vertex position z.</param>
		/// <param name="nx">Vertex normal x.</param>
		/// <param name="ny">Vertex normal y.</param>
		/// <param name="nz">Vertex normal z.</param>
		/// <param name="u">Vertex texture coordinate u.</param>
		/// <param name="v">Vertex texture coordinate v.</param>
		public virtual void AddHoleVertex2(int HoleIdx, double x, double y, double z, double nx, double ny, double nz, double u, double v) => AddHoleVertex(HoleIdx, x, y, z, nx, ny, nz, u, v);

		/// <summary>  Adds a polygon without hole.</summary>
		/// <param name="poly">Polygon.</param>
		public virtual void AddPolygon(Poly3 poly)
		{
			if (poly == null || poly.Points.Count == 0)
				return;

			foreach (Vector3 v in poly.Points)
				AddVertex(v, new Vector2());

			AddFace();
		}

		/// <summary>  Adds a polygon list without hole.</summary>
		/// <param name="polys">Polygon list.</param>
		public virtual void AddPolygons(Poly3List polys)
		{
			if (polys == null || polys.Count == 0)
				return;

			foreach (Poly3 p in polys)
				AddPolygon(p);
		}

		/// <summary>  Adds a polygon, holes are possible.</summary>
		/// <param name="poly">Polygon.</param>
		public virtual void AddPolygon(Poly3Ex poly)
		{
			if (poly == null || poly.ContourCount == 0)
				return;

			foreach (Vector3 v in poly.Contours[0].Points)
				AddVertex(v, new Vector2());

			// Contour ci of the input becomes hole ci - 1, which AddHoleVertex stores back in
			// contour ci.
			for (int ci = 1; ci < poly.ContourCount; ci++)
			{
				foreach (Vector3 v in poly.Contours[ci].Points)
					AddHoleVertex(ci - 1, v, new Vector2());
			}

			AddFace();
		}

		/// <summary>  Adds a polygon list, holes are possible.</summary>
		/// <param name="polys">Polygon list.</param>
		public virtual void AddPolygons(Poly3ExList polys)
		{
			if (polys == null || polys.Count == 0)
				return;

			foreach (Poly3Ex p in polys)
				AddPolygon(p);
		}

		/// <summary>  Stores the current polygon as a face in the geometry.</summary>
		public virtual void AddFace()
		{
			// Fewer than three vertices cannot make a face. The pending vertices are discarded.
			if (snipVertices.Count < 3)
			{
				snipVertices.Reset();
				polyline?.Contours.Clear();
				return;
			}

			// delete all contours that have not enough corners
			for (int i = polyline.ContourCount - 1; i >= 0; i--)
			{
				if (polyline.Contours[i].PointCount < 3)
					polyline.Contours.RemoveAt(i);
			}

			// at least one contour left?
			if (polyline.ContourCount == 0)
			{
				snipVertices.Reset();
				return;
			}

			// check for NaN values!
			for (int v = 0; v < snipVertices.Count; v++)
			{
				Vertex vtx = snipVertices.GetItem(v);

				if (double.IsNaN(vtx.x) || double.IsInfinity(vtx.x) || double.IsNaN(vtx.y) || double.IsInfinity(vtx.y) || double.IsNaN(vtx.z) || double.IsInfinity(vtx.z))
				{
					snipVertices.Reset();
					polyline.Contours.Clear();
					return;
				}
			}

			// reverse holes
			for (int c = 0; c < polyline.ContourCount; c++)
			{
				// Contours after the first are holes. Each one is reversed unless it already has
				// hole orientation, so the tesselator sees opposite windings.
				if (c > 0 && polyline.ContourIsHole(c) == false)
					polyline.Contours[c].Revert();
			}

			// if we have a triangle, test it for degeneration and compute the normal
			Vector3 normal;
			// A single triangle gets its normal from the cross product. It is rejected when any
			// side or the normal is shorter than 1e-5.
			if (snipVertices.Count == 3 && polyline.ContourCount == 1)
			{
				// test the triangle for degeneration (if any two vertices are close)
				bool degenerate = false;

				// get the vertex positions
				Vertex p0 = snipVertices.GetItem(0);
				Vertex p1 = snipVertices.GetItem(1);
				Vertex p2 = snipVertices.GetItem(2);

				Vector3 d0 = new(p1.x - p0.x, p1.y - p0.y, p1.z - p0.z);
				if (d0.Normalize() < 1e-5)
					degenerate = true;

				Vector3 d1 = new(p2.x - p0.x, p2.y - p0.y, p2.z - p0.z);
				if (d1.Normalize() < 1e-5)
					degenerate = true;

				Vector3 d2 = new(p1.x - p2.x, p1.y - p2.y, p1.z - p2.z);
				if (d2.Normalize() < 1e-5)
					degenerate = true;

				// create the normal
				normal = new Vector3();
				normal.x = d0.y * d1.z - d0.z * d1.y;
				normal.y = d0.z * d1.x - d0.x * d1.z;
				normal.z = d0.x * d1.y - d0.y * d1.x;
				if (normal.Normalize() < 1e-5)
					degenerate = true;

				// skip this triangle
				if (degenerate)
				{
					snipVertices.Reset();
					polyline.Contours.Clear();
					return;
				}
			}
			else
			{
				// get the polygon plane and use the normal
				try
				{
					normal = polyline.GetPolygonPlane().Normal;
				}
				catch
				{
					snipVertices.Reset();
					polyline.Contours.Clear();
					return;
				}

				// When the plane gives no usable normal, the averaged input normals of the first
				// three vertices are used instead. If those also cancel out, the polygon is
				// discarded.
				if (normal.Length < double.Epsilon)
				{
					// set an arbitrary normal
					Vertex p0 = snipVertices.GetItem(0);
					Vertex p1 = snipVertices.GetItem(1);
					Vertex p2 = snipVertices.GetItem(2);
					normal.x = (p0.nx + p1.nx + p2.nx) / 3.0;
					normal.y = (p0.ny + p1.ny + p2.ny) / 3.0;
					normal.z = (p0.nz + p1.nz + p2.nz) / 3.0;
					if (normal.Normalize() < double.Epsilon)
					{
						snipVertices.Reset();
						polyline.Contours.Clear();
						return;
					}
				}
			}

			// fix normals
			for (int v = 0; v < snipVertices.Count; v++)
			{
				Vertex vtx;
				vtx = snipVertices.GetItem(v);

				// illegal normal?
				if (double.IsNaN(vtx.nx) || double.IsInfinity(vtx.nx) || double.IsNaN(vtx.ny) || double.IsInfinity(vtx.ny) || double.IsNaN(vtx.nz) || double.IsInfinity(vtx.nz))
				{
					vtx.nx = normal.x;
					vtx.ny = normal.y;
					vtx.nz = normal.z;
				}
				// very small normal?
				else if (vtx.nx * vtx.nx + vtx.ny * vtx.ny + vtx.nz * vtx.nz < 1e-5)
				{
					vtx.nx = normal.x;
					vtx.ny = normal.y;
					vtx.nz = normal.z;
				}
				else
				{
					// check cosine to reverse normals or use face normal
					double cos = vtx.nx * normal.x + vtx.ny * normal.y + vtx.nz * normal.z;
					// A vertex normal that is nearly perpendicular to the face (|cos| < 0.25,
					// about 75.5 degrees or more) is replaced by the face normal. One pointing the
					// other way is flipped.
					if (Math.Abs(cos) < 0.25)
					{
						// normal way off?
						vtx.nx = normal.x;
						vtx.ny = normal.y;
						vtx.nz = normal.z;
					}
					// fix wrong orientation
					else if (cos < 0.0)
					{
						vtx.nx *= -1.0;
						vtx.ny *= -1.0;
						vtx.nz *= -1.0;
					}
				}

				// fix the texture coordinates
				if (double.IsNaN(vtx.u))
				{
					vtx.u = 0.0;
				}
				else if (double.IsNegativeInfinity(vtx.u))
				{
					vtx.u = -1.0;
				}
				else if (double.IsPositiveInfinity(vtx.u))
				{
					vtx.u = 1.0;
				}

				if (double.IsNaN(vtx.v))
				{
					vtx.v = 0.0;
				}
				else if (double.IsNegativeInfinity(vtx.v))
				{
					vtx.v = -1.0;
				}
				else if (double.IsPositiveInfinity(vtx.v))
				{
					vtx.v = 1.0;
				}

				// store vertex in array
				snipVertices.PutItem(v, ref vtx);
			}

			// triangulate the polygon if more than 4 corners or has holes
			if (snipVertices.Count > 4 || polyline.ContourCount > 1)
			{
				try {
					// tesselate the poly-line
					VertexArray va = VertexTesselator.Tesselate(polyline, snipVertices);
					if (va == null)
					{
						snipVertices.Reset();
						polyline.Contours.Clear();
						return;
					}

					// add triangles not vertices to the mesh!
					for (int vi = 0; vi < va.Count; vi += 3)
					{
						// get the next triangle
						Vertex vtx0 = va.GetItem(vi);
						Vertex vtx1 = va.GetItem(vi + 1);
						Vertex vtx2 = va.GetItem(vi + 2);

						// test orientation of normal and triangle
						Vector3 d0 = new(vtx1.x - vtx0.x, vtx1.y - vtx0.y, vtx1.z - vtx0.z);
						Vector3 d1 = new(vtx2.x - vtx0.x, vtx2.y - vtx0.y, vtx2.z - vtx0.z);

						d0.Normalize();
						d1.Normalize();
						Vector3 calcNormal = d0.CrossProduct(d1);
						double dp = Vector3.DotProduct(calcNormal, normal);

						// normals are reversed, swap two vertices to revert the triangle's orientation
						if (dp < 0.0)
						{
							Vertex vtx = vtx0;
							vtx0 = vtx2;
							vtx2 = vtx;
						}

						// insert vertices and faces
						int vidx0 = AddSnipVertex(ref vtx0);
						int vidx1 = AddSnipVertex(ref vtx1);
						int vidx2 = AddSnipVertex(ref vtx2);

						// store the face in the index list
						AddFaceToBuffers(vidx0, vidx1, vidx2, normal);
					}
				}
				catch {
					snipVertices.Reset();
					polyline.Contours.Clear();
					return;
				}
			}
			else if (snipVertices.Count == 4)
			{
				// insert vertices and faces
				Vertex vtx;
				vtx = snipVertices.GetItem(0);
				int vidx0 = AddSnipVertex(ref vtx);

				vtx = snipVertices.GetItem(1);
				int vidx1 = AddSnipVertex(ref vtx);

				vtx = snipVertices.GetItem(2);
				int vidx2 = AddSnipVertex(ref vtx);

				vtx = snipVertices.GetItem(3);
				int vidx3 = AddSnipVertex(ref vtx);

				// store the faces in the index list
				AddFaceToBuffers(vidx2, vidx3, vidx0, normal);
				AddFaceToBuffers(vidx2, vidx0, vidx1, normal);
			}
			else
			{
				// insert vertices and faces
				Vertex vtx;
				vtx = snipVertices.GetItem(0);
				int vidx0 = AddSnipVertex(ref vtx);

				vtx = snipVertices.GetItem(1);
				int vidx1 = AddSnipVertex(ref vtx);

				vtx = snipVertices.GetItem(2);
				int vidx2 = AddSnipVertex(ref vtx);

				// store the face in the index list
				AddFaceToBuffers(vidx0, vidx1, vidx2, normal);
			}

			// finish
			snipVertices.Reset();
			polyline.Contours.Clear();
		}

		/// <summary>  Adds a display list to the object.</summary>
		/// <param name='list'>IDisplayList object to add data from.</param>
		public virtual void AddDisplayList(IDisplayList list)
		{
			// Adding a list to itself would read faces while they are being appended, so that case
			// is skipped.
			if (list == null || list == this || list.FaceCount == 0)
				return;

			Vector3 p = new(), n = new();
			Vector2 t = new();
			var found = new int[3];

			// add all faces to the node
			for (int fc = 0; fc < list.FaceCount; fc++)
			{
				list.GetFace(fc, ref found[0], ref found[1], ref found[2]);

				for (int fi = 0; fi < 3; fi++)
				{
					list.GetVertex(found[fi], p);
					list.GetNormal(found[fi], n);
					list.GetTexcoord(found[fi], t);
					AddVertex(p, n, t);
				}

				AddFace();
			}
		}

		#endregion Public Member Functions and Members

		#region Public IDisplayList Member Accessors

		/// <summary>  Gets the number of vertices added to this mesh.</summary>
		public virtual int VertexCount
		{
			get
			{
				if (vertices == null)
					return 0;

				// cleanup state
				if (attention)
					ValidateVertices();

				return vertices.Count;
			}
		}

		/// <summary>  Gets the vertex array securly.</summary>
		public virtual VertexArray Vertices
		{
			get
			{
				// cleanup state
				if (attention)
					ValidateVertices();

				return vertices;
			}
		}

		/// <summary>  Gets the number of faces stored in the node.</summary>
		public virtual int FaceCount
		{
			get { return faceCount; }
		}

		/// <summary>  Gets the indices faces securly.</summary>
		public virtual int[] Faces
		{
			get
			{
				// cleanup state
				if (attention)
					ValidateVertices();

				return faces;
			}
		}

		/// <summary>  Gets the face normals array securly.</summary>
		public virtual float[] FaceNormals { get { return faceNormals; } }

		/// <summary>  Gets the edge count securly.</summary>
		public virtual int EdgeCount
		{
			get
			{
				// cleanup state
				if (attention)
					ValidateVertices();

				// edge data
				if (edges == null)
					ValidateEdges();

				return edgeCount;
			}
		}

		/// <summary>  Gets the edges array securly.</summary>
		public virtual VertexEdge[] Edges
		{
			get
			{
				// cleanup state
				if (attention)
					ValidateVertices();

				// edge data
				if (edges == null)
					ValidateEdges();

				return edges;
			}
		}

		/// <summary>  Gets or sets the surface material for rendering.</summary>
		public override IMaterial Material
		{
			get { return material; }
			set {
				// prepare
				IMaterial mat = material;

				// has changed?
				if (mat == value)
					return;

				// determins the new material
				if (value != null)
					material = value;
				else
					material = SceneManager.DefaultMaterial;

				// The new material's count is raised before the old one is released, so a
				// reference is never lost when counts are shared.
				material.ReferenceCount++;
				// free reference to current one
				if (mat != null)
					mat.ReferenceCount--;
			}
		}

		/// <summary>  Gets the IGeometryNode interface pointer to the scene node.</summary>
		public virtual ISceneNode SceneNode { get { return this; } }

		/// <summary>  Gets the position of a vertex <paramref name="index"/>.</summary>
		/// <param name="index">Item index.</param>
		/// <param name="vtx">Position destination.</param>
		public virtual void GetVertex(int index, Vector3 vtx)
		{
			Vertex v = vertices.GetItem(index);
			vtx.x = v.x;
			vtx.y = v.y;
			vtx.z = v.z;
		}

		/// <summary>  Gets the normal of a vertex <paramref name="index"/>.</summary>
		/// <param name="index">Item index.</param>
		/// <param name="nrm">Normal destination.</param>
		public virtual void GetNormal(int index, Vector3 nrm)
		{
			Vertex v = vertices.GetItem(index);
			nrm.x = v.nx;
			nrm.y = v.ny;
			nrm.z = v.nz;
		}

		/// <summary>  Gets the texture coordinates of a vertex <paramref name="index"/>.</summary>
		/// <param name="index">Item index.</param>
		/// <param name="tex">Texcoord destination.</param>
		public virtual void GetTexcoord(int index, Vector2 tex)
		{
			Vertex v = vertices.GetItem(index);
			tex.x = v.u;
			tex.y = v.v;
		}

		/// <summary>  Gets the vertex indices of a face <paramref name="index"/>.</summary>
		/// <param name="index">Item index.</param>
		/// <param name="vtx0">Index destination for vertex 0.</param>
		/// <param name="vtx1">Index destination for vertex 1.</param>
		/// <param name="vtx2">Index destination for vertex 2.</param>
		public virtual void GetFace(int index, ref int vtx0, ref int vtx1, ref int vtx2)
		{
			int nindex = index * 3;
			vtx0 = faces[nindex + 0];
			vtx1 = faces[nindex + 1];
			vtx2 = faces[nindex + 2];
		}

		/// <summary>  Gets the vertex indices of an edge <paramref name="index"/>.</summary>
		/// <param name="index">Item index.</param>
		/// <param name="edge">Edge.</param>
		public virtual void GetEdge(int index, ref VertexEdge edge) => edge = edges[index];

		/// <summary>  Gets a face normal <paramref name="index"/>.</summary>
		/// <param name="index">Item index.</param>
		/// <param name="fnrm">Normal destination.</param>
		public virtual void GetFaceNormal(int index, Vector3 fnrm)
		{
			fnrm.x = faceNormals[index * 3 + 0];
			fnrm.y = faceNormals[index * 3 + 1];
			fnrm.z = faceNormals[index * 3 + 2];
		}

		/// <summary>  Tests whether and where the mesh is intersected by the ray.</summary>
		/// <param name="ray">Ray for picking.</param>
		/// <param name="pos">Returns position of impact.</param>
		/// <param name="nrm">Returns normal of impact.</param>
		/// <param name="tex">Returns texture coordinate of impact.</param>
		/// <param name="face">Returns the affected face index.</param>
		public virtual bool Intersection(Ray ray, Vector3 pos, Vector3 nrm, Vector2 tex, out int face)
		{
			// result
			bool isect = false;
			face = -1;

			// face normal
			Vector3 fnrm = new();

			// determine whether or not the material is two sided
			bool twoSided = (material != null && material.TwoSided);

			// loop over all faces
			for (int f = 0; f < faceCount; f++)
			{
				// get the face normal s.t. we can cull backfacing triangles
				GetFaceNormal(f, fnrm);
				// Back faces are culled using the stored face normal unless the material is
				// two-sided.
				if (!twoSided && Vector3.DotProduct(ray.direction, fnrm) > 0.0)
					continue;

				// get triangle vertices
				Vertex p0 = vertices.GetItem(faces[(f * 3) + 0]);
				Vertex p1 = vertices.GetItem(faces[(f * 3) + 1]);
				Vertex p2 = vertices.GetItem(faces[(f * 3) + 2]);

				// compute some vectors
				double E1x = (p1.x - p0.x);
				double E1y = (p1.y - p0.y);
				double E1z = (p1.z - p0.z);
				double E2x = (p2.x - p0.x);
				double E2y = (p2.y - p0.y);
				double E2z = (p2.z - p0.z);

				// calculate the determinant
				double Px = ray.direction.y * E2z - ray.direction.z * E2y;
				double Py = ray.direction.z * E2x - ray.direction.x * E2z;
				double Pz = ray.direction.x * E2y - ray.direction.y * E2x;
				double det = (E1x * Px + E1y * Py + E1z * Pz);
				// A determinant near zero means the ray runs parallel to the triangle's plane.
				if (Math.Abs(det) < 1e-8)
					continue;   // parallel triangle

				// reciprocal
				double rdet = 1.0 / det;

				// calculate the triangular 'u' barycentric coordinate
				double Tx = ray.origin.x - p0.x;
				double Ty = ray.origin.y - p0.y;
				double Tz = ray.origin.z - p0.z;
				double u = (Tx * Px + Ty * Py + Tz * Pz) * rdet;
				if (u < 0.0 || u > 1.0)
					continue;   // skip triangle

				// calculate the triangular 'v' barycentric coordinate
				double Qx = Ty * E1z - Tz * E1y;
				double Qy = Tz * E1x - Tx * E1z;
				double Qz = Tx * E1y - Ty * E1x;
				double v = (ray.direction.x * Qx + ray.direction.y * Qy + ray.direction.z * Qz) * rdet;
				if (v < 0.0 || u + v > 1.0)
					continue;   // skip triangle

				// calculate the distance 't'
				double t = (E2x * Qx + E2y * Qy + E2z * Qz) * rdet;
				// Only hits in front of the origin and within ray.length count. Shortening
				// ray.length below means later faces must be closer, so the nearest hit wins.
				if (t <= 0.0 || t > ray.length)
					continue;   // beyond ray

				// compute the barycentric 'w' coordinate
				double w = 1.0 - u - v;

				// compute intersection position
				if (pos != null)
				{
					pos.x = (ray.origin.x + ray.direction.x * t);
					pos.y = (ray.origin.y + ray.direction.y * t);
					pos.z = (ray.origin.z + ray.direction.z * t);
				}

				// compute intersection normal (interpolate)
				if (nrm != null)
				{
					Vertex ip0 = vertices.GetItem(faces[(f * 3) + 0]);
					Vertex ip1 = vertices.GetItem(faces[(f * 3) + 1]);
					Vertex ip2 = vertices.GetItem(faces[(f * 3) + 2]);
					double N1x = (ip1.nx - ip0.nx);
					double N1y = (ip1.ny - ip0.ny);
					double N1z = (ip1.nz - ip0.nz);
					double N2x = (ip2.nx - ip0.nx);
					double N2y = (ip2.ny - ip0.ny);
					double N2z = (ip2.nz - ip0.nz);
					nrm.x = ip0.nx + (N1x * u) + (N2x * v);
					nrm.y = ip0.ny + (N1y * u) + (N2y * v);
					nrm.z = ip0.nz + (N1z * u) + (N2z * v);
					nrm.Normalize();
					// For a two-sided hit from behind, the interpolated normal is flipped to face
					// the ray.
					if (Vector3.DotProduct(ray.direction, fnrm) > 0.0)
						nrm.Invert();
				}

				// compute intersection texture coordinate (interpolate)
				if (tex != null)
				{
					Vertex ip0 = vertices.GetItem(faces[(f * 3) + 0]);
					Vertex ip1 = vertices.GetItem(faces[(f * 3) + 1]);
					Vertex ip2 = vertices.GetItem(faces[(f * 3) + 2]);
					double T1u = (ip1.u - ip0.u);
					double T1v = (ip1.v - ip0.v);
					double T2u = (ip2.u - ip0.u);
					double T2v = (ip2.v - ip0.v);
					tex.x = ip0.u + (T1u * u) + (T2u * v);
					tex.y = ip0.v + (T1v * u) + (T2v * v);
				}

				// adjust intersection
				ray.length = t;

				// result
				isect = true;
				face = f;
			}
			return isect;
		}

		/// <summary>  Determines whether or not a ray intersects with the mesh.</summary>
		/// <param name="ray">Ray for picking.</param>
		public virtual bool Intersects(Ray ray)
		{
			// loop over all faces
			for (int f = 0; f < faceCount; f++)
			{
				// get triangle vertices
				Vertex p0 = vertices.GetItem(faces[(f * 3) + 0]);
				Vertex p1 = vertices.GetItem(faces[(f * 3) + 1]);
				Vertex p2 = vertices.GetItem(faces[(f * 3) + 2]);

				// compute some vectors
				double E1x = (p1.x - p0.x);
				double E1y = (p1.y - p0.y);
				double E1z = (p1.z - p0.z);
				double E2x = (p2.x - p0.x);
				double E2y = (p2.y - p0.y);
				double E2z = (p2.z - p0.z);

				// calculate the determinant
				double Px = ray.direction.y * E2z - ray.direction.z * E2y;
				double Py = ray.direction.z * E2x - ray.direction.x * E2z;
				double Pz = ray.direction.x * E2y - ray.direction.y * E2x;
				double det = (E1x * Px + E1y * Py + E1z * Pz);
				if (Math.Abs(det) < 1e-8)
					continue;   // parallel triangle

				// reciprocal
				double rdet = 1.0 / det;

				// calculate the triangular 'u' barycentric coordinate
				double Tx = ray.origin.x - p0.x;
				double Ty = ray.origin.y - p0.y;
				double Tz = ray.origin.z - p0.z;
				double u = (Tx * Px + Ty * Py + Tz * Pz) * rdet;
				if (u < 0.0 || u > 1.0)
					continue;   // skip triangle

				// calculate the triangular 'v' barycentric coordinate
				double Qx = Ty * E1z - Tz * E1y;
				double Qy = Tz * E1x - Tx * E1z;
				double Qz = Tx * E1y - Ty * E1x;
				double v = (ray.direction.x * Qx + ray.direction.y * Qy + ray.direction.z * Qz) * rdet;
				if (v < 0.0 || u + v > 1.0)
					continue;   // skip triangle

				// calculate the distance 't'
				double t = (E2x * Qx + E2y * Qy + E2z * Qz) * rdet;
				// Returns on the first hit in range. It does no back-face culling and does not
				// shorten the ray.
				if (t <= 0.0 || t > ray.length)
					continue;   // beyond ray

				// OK, we've found an intersection
				return true;
			}

			// no intersection at all
			return false;
		}

		/// <summary>
		///  Gets the index of an edge defined by two vertex indices.
		/// </summary>
		/// <remarks>
		///  Usefull to determine the sharpness of the face's borders.
		/// </remarks>
		public virtual int FindEdge(int v1, int v2)
		{
			if (attention)
				ValidateVertices();
			if (edges == null)
				ValidateEdges();
			if (edges == null || edgeCount == 0)
				return -1;

			// The key has to match the v1 <= v2 order used in ValidateEdges for the binary search
			// to work.
			VertexEdge edge = new()
			{
				v1 = Math.Min(v1, v2),
				v2 = Math.Max(v1, v2)
			};
			var comparer = new VertexEdgeComparer();
			int idx = Array.BinarySearch(edges, edge, comparer);
			if (idx >= 0)
				return idx;
			return -1;
		}
		#endregion Public IDisplayList Member Accessors

		#region Contructor(s)
		/// <summary>  Initializes an instance of this class.</summary>
		/// <param name="creator">Pointer to the node's creator.</param>
		/// <exception cref="ArgumentNullException">  Thrown when a pointer passed to the function
		///  is null (Nothing in Visual Basic).</exception>
		public GeometryNode(ISceneNodeFactory creator)
			: base(creator)
		{
			material = SceneManager.DefaultMaterial;
			localBounds = new Torvolio.CyVisu.SceneGraph.BoundingBox();
			localBounds.Reset();
			vertices = new VertexArray();
			snipVertices = new VertexArray();
		}
		#endregion Contructor(s)

		#region Private Methods: AddSnipVertex, AddFaceToBuffers, ValidateVertices, ValidateEdges
		private int AddSnipVertex(ref Vertex v)
		{
			// add the vertex to the object
			int r = vertices.Add(ref v);
			// Marks the vertex set as unmerged. Every accessor that hands out vertices, faces or
			// edges runs ValidateVertices first.
			attention = true;

			// expand object's bounding box
			localBounds.AddPoint(v.x, v.y, v.z);
			InvalidateBounds(true);
			return r;
		}

		private void AddFaceToBuffers(int i0, int i1, int i2, Vector3 normal)
		{
			// A face index must point into the merged vertex array. Out-of-range indices stop here
			// before anything is written to the buffers.
			if (i0 >= vertices.Count || i0 < 0) throw null;
			if (i1 >= vertices.Count || i1 < 0) throw null;
			if (i2 >= vertices.Count || i2 < 0) throw null;

			int idx;
			// Grows when the next face would reach capacity, so one slot of three ints always
			// stays free. The first buffer holds 64 faces (192 ints). Below 64 faces it grows by
			// 64, up to 256 by 128, then by half. For example 64 -> 128 -> 256 -> 384 -> 576
			// faces.
			if (faces == null || faceCount + 1 >= faces.Length / 3)
			{
				if (faces == null)
				{
					faces = new int[192];
				}
				else
				{
					int oldcnt = faces.Length / 3;
					if (oldcnt > 256)
						oldcnt += oldcnt >> 1;
					else if (oldcnt > 64)
						oldcnt += 128;
					else
						oldcnt += 64;
					var nbuff = new int[oldcnt * 3];
					Array.Copy(faces, 0, nbuff, 0, faceCount * 3);
					faces = nbuff;
				}
			}
			idx = faceCount * 3;
			faces[idx + 0] = i0;
			faces[idx + 1] = i1;
			faces[idx + 2] = i2;

			// Face normals use the same growth rule as the face indices, so both buffers keep
			// three entries per face at the same offset idx.
			if (faceNormals == null || faceCount + 1 >= faceNormals.Length / 3)
			{
				if (faceNormals == null)
				{
					faceNormals = new float[192];
				}
				else
				{
					int oldcnt = faceNormals.Length / 3;
					if (oldcnt > 256)
						oldcnt += oldcnt >> 1;
					else if (oldcnt > 64)
						oldcnt += 128;
					else
						oldcnt += 64;
					var nbuff = new float[oldcnt * 3];
					Array.Copy(faceNormals, 0, nbuff, 0, faceCount * 3);
					faceNormals = nbuff;
				}
			}
			faceNormals[idx + 0] = (float)normal.x;
			faceNormals[idx + 1] = (float)normal.y;
			faceNormals[idx + 2] = (float)normal.z;

			faceCount++;
		}

		/// <summary>
		///  Validates the vertex set - searching of face indices.
		/// </summary>
		private void ValidateVertices()
		{
			// already done?
			if (attention == false)
				return;
			// Cleared first, so that re-entry through the accessors called below cannot start a
			// second merge.
			attention = false;

			// check duplicate entries of positions
			// allocate sorting buffer
			if (vertices == null || vertices.Count <= 1)
				return;

			// The vertices are rebuilt from a sorted, deduplicated copy, so every face index has
			// to be looked up again. Old indices are meaningless once the vertices are replaced.
			VertexArray uniq = vertices.Clone();
			uniq.Sort();
			uniq.UniqueSorted();
			var newFaces = new int[faceCount * 3];
			for (int f = 0; f < faceCount * 3; f++)
			{
				Vertex v = vertices.GetItem(faces[f]);
				newFaces[f] = uniq.IndexOfSorted(ref v);
				// Falls back first to a tolerance search (1e-5), then to appending. This way every
				// face corner ends up with a valid index even when the exact sorted lookup misses.
				if (newFaces[f] < 0)
				{
					newFaces[f] = uniq.IndexOf(ref v, 1e-5);
					if (newFaces[f] < 0)
						newFaces[f] = uniq.Add(ref v);
				}
				ValidatingFaces?.Invoke(this, null);
			}
			vertices.Clear();
			vertices = uniq;
			faces = newFaces;

			// reset topological data
			edgeCount = 0;
			edges = null;
		}

		/// <summary>
		///  Validates the edges of the faces.
		/// </summary>
		private void ValidateEdges()
		{
			// reset info
			edgeCount = 0;
			edges = null;

			// allocate a list of edges
			List<VertexEdge> edgelist = new(faceCount * 3);

			// create edge candidates...
			int vcount = vertices.Count;
			for (int f = 0; f < faceCount; f++)
			{
				int fi = f * 3;
				for (int i = 0; i < 3; i++)
				{
					int v1 = faces[fi + i];
					int v2 = faces[fi + (i + 1) % 3];

					// sort the indices from less to greater
					if (v1 > v2)
					{
						int tmp = v1;
						v1 = v2;
						v2 = tmp;
					}

					// insert the vertex pair only if correct
					if (v1 >= 0 && v1 < vcount && v2 >= 0 && v2 < vcount)
					{
						VertexEdge edge;
						edge.v1 = v1;
						edge.v2 = v2;
						edge.f1 = f;
						edge.f2 = -1;
						edge.dot = 0.0;
						edgelist.Add(edge);
					}
				}
			}

			// sort all the edges
			edgelist.Sort(new VertexEdgeComparer());

			// iterate the edges…
			var elist = new List<VertexEdge>();
			int cidx = 0;
			int ecount = edgelist.Count;
			var n1s = new Vector3();
			var n2s = new Vector3();
			VertexEdge temp;
			while (cidx < ecount)
			{
				// outs
				if (cidx == ecount - 1)
				{
					elist.Add(edgelist[cidx]);
					break;
				}

				// An edge with no equal neighbour after sorting is a border edge, and its f2 stays
				// -1. Only pairs of equal edges are merged, so an edge shared by three or more
				// faces pairs up the first two and leaves the rest as separate entries.
				if (edgelist[cidx + 0].v1 != edgelist[cidx + 1].v1 ||
						edgelist[cidx + 0].v2 != edgelist[cidx + 1].v2)
				{
					// boundary
					elist.Add(edgelist[cidx + 0]);
					cidx++;
				}
				else
				{
					// create new edge
					temp.v1 = edgelist[cidx + 0].v1;
					temp.v2 = edgelist[cidx + 0].v2;
					temp.f1 = edgelist[cidx + 0].f1;
					temp.f2 = edgelist[cidx + 1].f1;
					GetFaceNormal(temp.f1, n1s);
					GetFaceNormal(temp.f2, n2s);
					// The cosine between the two face normals. Values near 1 or -1 mean the faces
					// are coplanar, and GetFaceBorderInfo then treats the edge as smooth.
					temp.dot = n1s.DotProduct(n2s); //..dot product should be ~1
					elist.Add(temp);
					cidx += 2;
				}
			}

			// store results
			edgeCount = elist.Count;
			edges = elist.ToArray();
		}
		#endregion Private Methods: AddSnipVertex, AddFaceToBuffers, ValidateVertices, ValidateEdges

		#region Private Class: VertexEdgeComparer
		/// <summary>
		/// Orders edges by v1, then by v2. This order must match both the sort in ValidateEdges and
		/// the BinarySearch calls.
		/// </summary>
		private class VertexEdgeComparer : IComparer<VertexEdge>
		{
			public int Compare(VertexEdge x, VertexEdge y)
			{
				if (x.v1 < y.v1)
					return -1;
				if (x.v1 > y.v1)
					return 1;
				if (x.v2 < y.v2)
					return -1;
				if (x.v2 > y.v2)
					return 1;
				return 0;
			}
		}
		#endregion Private Class: VertexEdgeComparer
	}
}
