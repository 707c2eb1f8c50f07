using System;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyVisu.Geometry
{
	/// <summary>
	/// Data structure used for storing a single vertex with all its attributes (position, normal, tex coords)
	/// </summary>
	public struct Vertex
	{
		/// <summary>
		/// Epsilon used for limit comparisons
		/// </summary>
		public const double Eps0 = 1e-5;
		/// <summary>
		/// The position of the vertex on the x axis (coordinate in local space)
		/// </summary>
		public double x;
		/// <summary>
		/// The position of the vertex on the y axis (coordinate in local space)
		/// </summary>
		public double y;
		/// <summary>
		/// The position of the vertex on the z axis (coordinate in local space)
		/// </summary>
		public double z;
		/// <summary>
		/// Vertex normal on the x axis
		/// </summary>
		public double nx;
		/// <summary>
		/// Vertex normal on the y axis
		/// </summary>
		public double ny;
		/// <summary>
		/// Vertex normal on the z axis
		/// </summary>
		public double nz;
		/// <summary>
		/// Texture coordinates on horizontal axis (U)
		/// </summary>
		public double u;
		/// <summary>
		/// Texture coordinates on vertical axis (V)
		/// </summary>
		public double v;
		/// <summary>
		/// Gets a value indicating whether the normal on this vertex is valid (is not zero)
		/// </summary>
		/// <value>
		/// <c>true</c> if the normal on this vertex is valid; otherwise, <c>false</c>.
		/// </value>
		public bool ValidNormal
		{
			// Compares against double.Epsilon, the smallest positive double, so any normal that is
			// not exactly zero counts as valid.
			get { return System.Math.Sqrt(nx * nx + ny * ny + nz * nz) > double.Epsilon; }
		}
		/// <summary>
		/// Sets a new value to normal, also normalizing it
		/// </summary>
		/// <param name="newX">The new x coordinate of normal</param>
		/// <param name="newY">The new y coordinate of normal</param>
		/// <param name="newZ">The new z coordinate of normal</param>
		public void SetNormal(float newX, float newY, float newZ)
		{
			nx = newX;
			ny = newY;
			nz = newZ;
			// A zero normal is left as zero rather than divided by zero.
			double norm = System.Math.Sqrt(nx * nx + ny * ny + nz * nz);
			if (norm > double.Epsilon)
			{
				nx /= norm;
				ny /= norm;
				nz /= norm;
			}
		}

		/// <summary>
		/// Compares the values of the fields of two indifidual veertices.
		/// </summary>
		/// <param name="vtx">Vertex to compare to</param>
		/// <param name="eps0">The eps0 value to use (the default equal value or epsilon)</param>
		/// <returns> -1, vtx larger than this; 0, vtx equal to this; 1, vtx smaller than this</returns>
		public int CompareTo(ref Vertex vtx, double eps0)
		{
			// Lexicographic order with tolerance: position, then texture coordinates, then normal.
			// Two fields count as equal when they are within eps0. Such equality is not
			// transitive, so values chained 0.6*eps0 apart can compare equal pairwise but not end
			// to end.
			if (x + eps0 < vtx.x)
				return -1;
			if (vtx.x + eps0 < x)
				return 1;
			if (y + eps0 < vtx.y)
				return -1;
			if (vtx.y + eps0 < y)
				return 1;
			if (z + eps0 < vtx.z)
				return -1;
			if (vtx.z + eps0 < z)
				return 1;
			if (u + eps0 < vtx.u)
				return -1;
			if (vtx.u + eps0 < u)
				return 1;
			if (v + eps0 < vtx.v)
				return -1;
			if (vtx.v + eps0 < v)
				return 1;
			if (nx + eps0 < vtx.nx)
				return -1;
			if (vtx.nx + eps0 < nx)
				return 1;
			if (ny + eps0 < vtx.ny)
				return -1;
			if (vtx.ny + eps0 < ny)
				return 1;
			if (nz + eps0 < vtx.nz)
				return -1;
			if (vtx.nz + eps0 < nz)
				return 1;
			return 0;
		}

		/// <summary>
		/// Compares the values of the fields of this vertex with the on in the given point
		/// </summary>
		/// <param name="pos">Position vector to compare to</param>
		/// <param name="eps0">The eps0 value to use (the default equal value or epsilon)</param>
		/// <returns> -1, pos larger than this; 0, pos equal to this; 1, pos smaller than this</returns>
		public int CompareTo(Vector3 pos, double eps0)
		{
			// Compares position only and ignores normals and texture coordinates. This is the
			// order IndexOfSorted(Vector3) relies on.
			if (x + eps0 < pos.x)
				return -1;
			if (pos.x + eps0 < x)
				return 1;
			if (y + eps0 < pos.y)
				return -1;
			if (pos.y + eps0 < y)
				return 1;
			if (z + eps0 < pos.z)
				return -1;
			if (pos.z + eps0 < z)
				return 1;
			return 0;
		}

		///<summary>
		/// Applies the given transformation matrix on this vertex.
		///</summary>
		///<param name="trans">Transformation matrix to apply.</param>
		///<param name="texTrans">Texture coordinates transformation to apply</param>
		///<exception cref="ArgumentNullException">The trans argument is null.</exception>
		public void Transform(Transform3D trans, Matrix4 texTrans)
		{
			if (trans == null)
				throw new BaseArgumentNullException("Vertex.Transform(ITransform)");
			Matrix4 matrix = trans.Matrix;
			Matrix4 imatrix = trans.InverseMatrix;
			// position and tex coords transforms
			double tx = x * matrix[0, 0] + y * matrix[1, 0] + z * matrix[2, 0] + matrix[3, 0];
			double ty = x * matrix[0, 1] + y * matrix[1, 1] + z * matrix[2, 1] + matrix[3, 1];
			double tz = x * matrix[0, 2] + y * matrix[1, 2] + z * matrix[2, 2] + matrix[3, 2];
			double tw = x * matrix[0, 3] + y * matrix[1, 3] + z * matrix[2, 3] + matrix[3, 3];
			x = tx / tw;
			y = ty / tw;
			z = tz / tw;
			// normal transform
			tx = nx * imatrix[0, 0] + ny * imatrix[0, 1] + nz * imatrix[0, 2];
			ty = nx * imatrix[1, 0] + ny * imatrix[1, 1] + nz * imatrix[1, 2];
			tz = nx * imatrix[2, 0] + ny * imatrix[2, 1] + nz * imatrix[2, 2];
			double norm = System.Math.Sqrt(tx * tx + ty * ty + tz * tz);
			if (norm > double.Epsilon)
			{
				nx = tx / norm;
				ny = ty / norm;
				nz = tz / norm;
			}//if norm
			if (texTrans != null)
			{
				matrix = texTrans;
				// U and V are treated as a point (u, v, 1) on the texture matrix, with the w row
				// applied as well.
				tx = u * matrix[0, 0] + v * matrix[1, 0] + 1 * matrix[2, 0] + matrix[3, 0];
				ty = u * matrix[0, 1] + v * matrix[1, 1] + 1 * matrix[2, 1] + matrix[3, 1];
				tw = u * matrix[0, 3] + v * matrix[1, 3] + 1 * matrix[2, 3] + matrix[3, 3];
				u = tx / tw;
				v = ty / tw;
			}
		}// Transform

		/// <summary>
		/// Applies the given transformation matrix on this vertex.
		/// </summary>
		public void Transform(Matrix4 trans, Matrix4 invTrans, Matrix4 texTrans)
		{
			// Same as the Transform3D overload, except that the caller supplies the inverse
			// matrix.
			double tx = x * trans[0, 0] + y * trans[1, 0] + z * trans[2, 0] + trans[3, 0];
			double ty = x * trans[0, 1] + y * trans[1, 1] + z * trans[2, 1] + trans[3, 1];
			double tz = x * trans[0, 2] + y * trans[1, 2] + z * trans[2, 2] + trans[3, 2];
			double tw = x * trans[0, 3] + y * trans[1, 3] + z * trans[2, 3] + trans[3, 3];
			x = tx / tw;
			y = ty / tw;
			z = tz / tw;

			// normal transform
			tx = nx * invTrans[0, 0] + ny * invTrans[0, 1] + nz * invTrans[0, 2];
			ty = nx * invTrans[1, 0] + ny * invTrans[1, 1] + nz * invTrans[1, 2];
			tz = nx * invTrans[2, 0] + ny * invTrans[2, 1] + nz * invTrans[2, 2];
			double norm = System.Math.Sqrt(tx * tx + ty * ty + tz * tz);
			if (norm > double.Epsilon)
			{
				nx = tx / norm;
				ny = ty / norm;
				nz = tz / norm;
			}

			if (texTrans != null)
			{
				tx = u * texTrans[0, 0] + v * texTrans[1, 0] + 1 * texTrans[2, 0] + texTrans[3, 0];
				ty = u * texTrans[0, 1] + v * texTrans[1, 1] + 1 * texTrans[2, 1] + texTrans[3, 1];
				tw = u * texTrans[0, 3] + v * texTrans[1, 3] + 1 * texTrans[2, 3] + texTrans[3, 3];
				u = tx / tw;
				v = ty / tw;
			}
		}// Transform

		/// <summary>
		/// Computes a hash code for this object
		/// </summary>
		public override int GetHashCode()
		{
			// Equals allows a tolerance that is not transitive, so no field-based hash can agree
			// with it. A constant hash keeps vertices that are equal within Eps0 in one bucket.
			return 0;
		}

		/// <summary>
		/// Checks wether the given object is equal to this one
		/// </summary>
		public override bool Equals(object obj)
		{
			if (obj is Vertex)
			{
				Vertex vtx = (Vertex)obj;
				// Equality uses the Eps0 tolerance, not exact field equality.
				return this.CompareTo(ref vtx, Eps0) == 0;
			}
			return false;
		}

		/// <summary>
		/// Equality between two vertices
		/// </summary>
		public static bool operator ==(Vertex vl, Vertex vr)
		{
			return vl.CompareTo(ref vr, Eps0) == 0;
		}

		/// <summary>
		/// Inequality between two vertices
		/// </summary>
		public static bool operator !=(Vertex vl, Vertex vr)
		{
			return vl.CompareTo(ref vr, Eps0) != 0;
		}
	}// struct Vertex
} // end of namespace Torvolio.CyVisu.Geometry
