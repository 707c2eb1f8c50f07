using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyOpenSolid;
using Torvolio.PrilaZo;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// Represents a solid face with pregenerated Poly3Ex representation and Plane.
	/// This is an optimized representation of a solid face used in CsgSolidInfo.FacePoly3Exs and CsgSolidInfo.FacePlanes.
	/// </summary>
	public class CsgSolidFace
	{
		private readonly CsgSolidInfo parentInfo;
		private Face face;
		private readonly Poly3Ex poly;
		private readonly Plane plane;

		/// <summary>
		/// The poly may be null. The plane then stays null and IsValid is false.
		/// </summary>
		public CsgSolidFace(Face face, CsgSolidInfo parentSolidInfo)
		{
			parentInfo = parentSolidInfo;
			this.face = face;
			poly = Solid.FaceToPoly(face);

			if (poly != null)
			{
				plane = poly.GetPolygonPlane();
				// Tag caches the inverted normal for PlaneNormalInverted. Transform must refresh
				// it whenever the plane changes.
				plane.Tag = plane.Normal.Inverted();
			}
		}

		/// <summary>
		/// Face.
		/// </summary>
		public Face Face
		{
			get { return face; }
		}

		/// <summary>
		/// Poly3Ex that represents this face.
		/// </summary>
		public Poly3Ex Poly
		{
			get { return poly; }
		}

		/// <summary>
		/// Plane of this face.
		/// </summary>
		public Plane Plane
		{
			get { return plane; }
		}

		/// <summary>
		/// Returns an inverted plane normal that is cached and stored in Plane Tag. Plane tag is type of Vector3. It is used by CsgSolidInfo.FacePlanes.
		/// </summary>
		public Vector3 PlaneNormalInverted
		{
			get
			{
				if (plane != null)
					return plane.Tag as Vector3;

				return null;
			}
		}

		/// <summary>
		/// Returns CsgSolidInfo that contains this face.
		/// </summary>
		public CsgSolidInfo ParentInfo
		{
			get { return parentInfo; }
		}

		/// <summary>
		/// True if this face has a valid plane (not null and with Tag as Vector3)
		/// </summary>
		public bool IsValid
		{
			get { return plane != null && (plane.Tag is Vector3); }
		}

		/// <summary>
		/// Copy face parameters from another face.
		/// </summary>
		/// <param name="sourceFace">Source face.</param>
		public void CopyFaceParameters(CsgSolidFace sourceFace)
		{
			if (sourceFace == null)
				return;

			// Exceptions are logged and swallowed, so the face may be left partly updated.
			try
			{
				face.SurfaceNb = sourceFace.face.SurfaceNb;

				// Loops are paired by position. Only pairs with equal vertex counts above two are
				// copied.
				for (int k = 0; k < Util.Min(face.loopCount, sourceFace.face.loopCount); k++)
					if (face.loops[k].vertexCount == sourceFace.face.loops[k].vertexCount && face.loops[k].vertexCount > 2)
					{
						int v1 = FindVertex(face.loops[k], sourceFace.face.loops[k].vertices[0]);
						int v2 = FindVertex(face.loops[k], sourceFace.face.loops[k].vertices[1]);

						// The direction is inferred from where the second source vertex lands. If
						// it is not v1+1, the walk goes backwards and wraps: with 4 vertices, 0
						// steps to 3.
						bool dir = (v2 == (v1 + 1) % face.loops[k].vertexCount);

						// Only normals and UVs are copied. Positions are matched within tolerance
						// and are never changed.
						if (v1 >= 0 && v2 >= 0)
							for (int j = 0; j < sourceFace.face.loops[k].vertexCount; j++)
							{
								face.loops[k].vertices[v1].nx = sourceFace.face.loops[k].vertices[j].nx;
								face.loops[k].vertices[v1].ny = sourceFace.face.loops[k].vertices[j].ny;
								face.loops[k].vertices[v1].nz = sourceFace.face.loops[k].vertices[j].nz;
								face.loops[k].vertices[v1].u = sourceFace.face.loops[k].vertices[j].u;
								face.loops[k].vertices[v1].v = sourceFace.face.loops[k].vertices[j].v;

								if (dir)
									v1 = (v1 + 1) % sourceFace.face.loops[k].vertexCount;
								else
									v1 = (v1 - 1 + sourceFace.face.loops[k].vertexCount) % sourceFace.face.loops[k].vertexCount;

								if (v1 < 0 || v2 < 0)
									break;
							}
					}
			}
			catch (System.Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Create face parameters.
		/// </summary>
		/// <param name="sourceFace">Source face.</param>
		public void CreateFaceParameters(CsgSolidFace sourceFace)
		{
			if (sourceFace == null)
				return;

			face.SurfaceNb = sourceFace.face.SurfaceNb;

			// Texture mode stays 0 when the parent node is not a CsgNodeSolid.
			int texMode = 0;
			var csgNodeSolid = sourceFace.parentInfo.Node as CsgNodeSolid;

			if (csgNodeSolid != null)
				texMode = CsgSolidInfo.GetTexcoordCalculationMode(csgNodeSolid.TextureModeParams);

			for (int loopIndex = 0; loopIndex < face.loopCount; loopIndex++)
				for (int vertexIndex = 0; vertexIndex < face.loops[loopIndex].vertexCount; vertexIndex++)
				{
					// Each vertex is moved back into the node's local frame, given UVs there, then
					// moved out again. This order keeps the texture mapping independent of the
					// final transformation.
					face.loops[loopIndex].vertices[vertexIndex].Transform(sourceFace.parentInfo.FinalTransformationInverse, sourceFace.parentInfo.FinalTransformation);
					face.loops[loopIndex].vertices[vertexIndex].CalculateUV(texMode);
					face.loops[loopIndex].vertices[vertexIndex].Transform(sourceFace.parentInfo.FinalTransformation, sourceFace.parentInfo.FinalTransformationInverse);
				}
		}

		/// <summary>
		/// Transform the face, its polygon and plane.
		/// </summary>
		/// <param name="transformation">Transformation matrix.</param>
		public virtual void Transform(Matrix4 transformation)
		{
			try
			{
				// Poly, plane and vertices are transformed together so they stay consistent. The
				// plane is recomputed from the transformed poly, and its cached Tag is refreshed.
				if (poly != null)
				{
					poly.Transform(transformation);
					plane.CopyValuesFrom(poly.GetPolygonPlane());
					plane.Tag = plane.Normal.Inverted();
				}

				for (int loopIndex = 0; loopIndex < face.loopCount; loopIndex++)
					for (int vertexIndex = 0; vertexIndex < face.loops[loopIndex].vertexCount; vertexIndex++)
						face.loops[loopIndex].vertices[vertexIndex].Transform(transformation);
			}
			catch (System.Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		internal void PrintVectors()
		{
			foreach (Vertex v in face.loops[0].vertices)
			{
			}
		}

		/// <summary>
		/// Returns the first vertex whose position is near-equal, or -1 if none matches.
		/// </summary>
		private static int FindVertex(Loop loop, Vertex vertex)
		{
			for (int i = 0; i < loop.vertexCount; i++)
				if (Util.NearEqual(loop.vertices[i].x, vertex.x) && Util.NearEqual(loop.vertices[i].y, vertex.y) && Util.NearEqual(loop.vertices[i].z, vertex.z))
					return i;

			return -1;
		}
	}
}
