/*
 * A polygon face stored as indices into a MacroMesh coordinate array, with a flag byte and a
 * neighbour flag; every geometric query looks its points up in the mesh passed in. Plane
 * construction skips points that coincide within 1e-05. Further queries test planarity and bends,
 * compute a Newell-style plane, and give per-face volume and moment terms built from a fan of
 * triangles around vertex 0. Reverse and the clone helpers change orientation or copy the indices.
 * MacroSolidClippedSurface stores the edges where a surface is cut, together with a lambda value
 * for each cut.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Schema;
using System.Runtime.Serialization;

using Brivelin.CyAEC;
using Brivelin.CyAEC.Elements;
using Brivelin.PrilaZo.Collections;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.Instances;
using Brivelin.CyVisu.Colors;
using Brivelin.CyVisu;
using Brivelin.CySolid;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Mesh;


namespace Brivelin.PlugIns.PsiTherm3D.Mesh
{
	/// <summary>
	/// Solid surface
	/// </summary>
	[Serializable]
	public class MacroSolidSurface : ISerializable
	{
		/// <summary>
		/// Bit flags that are combined in type.
		/// </summary>
		public const byte FLAG_BOUNDARY_OUTSIDE = (byte)0x01;
		public const byte FLAG_BOUNDARY_SUPER = (byte)0x02;

		/// <summary>
		/// Not serialized; only indexList and type are written.
		/// </summary>
		public bool hasNeighbor;

		public int[] indexList;
		public byte type;

		public MacroSolidSurface(int[] indexList)
		{
			this.indexList = indexList;
		}

		/// <summary>
		/// Copies the indices only, so type and hasNeighbor start at their defaults in the copy.
		/// </summary>
		public MacroSolidSurface(MacroSolidSurface src)
		{
			indexList = new int[src.indexList.Length];
			for (int i = 0; i < indexList.Length; i++)
			{
				indexList[i] = src.indexList[i];
			}
		}

		protected MacroSolidSurface(SerializationInfo info, StreamingContext context)
		{
			try
			{
				// If indexList is read but type is missing, the catch keeps the indices and type
				// stays 0.
				indexList = (int[])info.GetValue("indexList", typeof(int[]));
				type = (byte)info.GetValue("type", typeof(byte));
			}
			catch { }
		}

		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("indexList", indexList);
			info.AddValue("type", type);
		}

		/// <summary>
		/// Picks vertex 0, then the next vertex more than 1e-05 from it, then the next one more
		/// than 1e-05 from that second point; null if either is missing or a lookup throws.
		/// </summary>
		public Plane GetPlane(MacroMesh mesh)
		{
			try
			{
				Vector3 cnt = mesh.coords[indexList[0]].coord;
				int idx = 1;
				Vector3 p2 = null;
				while ((idx < indexList.Length) && (p2 == null))
				{
					if (cnt.GetDistanceTo(mesh.coords[indexList[idx]].coord) > 1e-05)
					{
						p2 = mesh.coords[indexList[idx]].coord;
					}
					idx++;
				}
				if (p2 == null)
				{
					return null;
				}
				Vector3 p3 = null;
				while ((idx < indexList.Length) && (p3 == null))
				{
					if (p2.GetDistanceTo(mesh.coords[indexList[idx]].coord) > 1e-05)
					{
						p3 = mesh.coords[indexList[idx]].coord;
					}
					idx++;
				}
				if (p3 == null)
				{
					return null;
				}
				return new Plane(cnt, p2, p3);
			}
			catch { }
			return null;
		}

		public Plane GetPlane(MacroMesh mesh, int startInd, ref int middelInd)
		{
			try
			{
				int iLen = indexList.Length;
				if (startInd >= iLen)
				{
					return null;
				}

				Vector3 cnt = mesh.coords[indexList[startInd]].coord;
				int idx = startInd + 1;
				Vector3 p2 = null;
				// Walks cyclically from startInd. With four vertices and startInd 2, the second
				// point is searched at idx 3, 4, 5, which are indices 3, 0, 1. The third search
				// may reach startInd itself again at idx 6.
				while ((idx < startInd + iLen) && (p2 == null))
				{
					if (cnt.GetDistanceTo(mesh.coords[indexList[idx % iLen]].coord) > 1e-05)
					{
						p2 = mesh.coords[indexList[idx % iLen]].coord;
					}
					idx++;
				}
				if (p2 == null) return null;

				// The unwrapped position of the second point, which can be at or past
				// indexList.Length; IsOnEdge uses this to jump ahead and to end its loop.
				middelInd = idx - 1;
				Vector3 p3 = null;
				while ((idx <= startInd + iLen) && (p3 == null))
				{
					if (p2.GetDistanceTo(mesh.coords[indexList[idx % iLen]].coord) > 1e-05)
					{
						p3 = mesh.coords[indexList[idx % iLen]].coord;
					}
					idx++;
				}
				if (p3 == null)
				{
					return null;
				}
				return new Plane(cnt, p2, p3);
			}
			catch { }
			return null;
		}

		public bool IsPointInside(Vector3 pt, MacroMesh mesh)
		{
			int len = indexList.Length;
			if (len < 3)
			{
				return false;
			}

			Poly3 poly3 = new Poly3();
			for (int i = 0; i < len; i++)
			{
				int idx = poly3.Points.Add(mesh.coords[indexList[i]].coord);
			}
			return poly3.IsPointInside(pt);
		}

		public Plane GetPolygonPlane(MacroMesh mesh)
		{
			double A;
			double B;
			double C;
			double x;
			double y;
			double z;
			int count = indexList.Length;
			double k = 0.0;
			z = k;
			y = k;
			x = k;
			C = k;
			B = k;
			A = k;
			for (int i = 0; i < count; i++)
			{
				int idx = i + 1;
				if (idx >= count)
				{
					idx = 0;
				}
				Vector3 pos = mesh.coords[indexList[i]].coord;
				Vector3 next = mesh.coords[indexList[idx]].coord;
				// Newell's method sums edge cross terms. For the unit square (0,0,0), (1,0,0),
				// (1,1,0), (0,1,0) it gives A=0, B=0 and C=2, so the normal is (0,0,1). The length
				// dd is twice the polygon area.
				A += (pos.y - next.y) * (pos.z + next.z);
				B += (pos.z - next.z) * (pos.x + next.x);
				C += (pos.x - next.x) * (pos.y + next.y);
				x += pos.x;
				y += pos.y;
				z += pos.z;
			}
			double dd = Util.Sqrt(A * A + B * B + C * C);
			// Near-zero area, for example from collinear or coincident points, gives no plane.
			if (dd >= 1e-08)
			{
				Vector3 normal = new Vector3(A / dd, B / dd, C / dd);
				double d = normal.DotProduct(mesh.coords[indexList[0]].coord);
				return new Plane(normal, d);
			}
			return null;
		}

		/// <summary>
		/// returns the volume of the solid surface
		/// </summary>
		internal double GetVolume(MacroMesh surfMesh)
		{
			double result = 0;
			if (indexList.Length < 3) throw new Exception("Not enough nodes in solid surface for calculating the area");

			Vector3 pt1 = new Vector3(surfMesh.coords[indexList[0]].coord);
			int count = indexList.Length;
			Vector3 vecA;
			Vector3 vecB;

			for (int i = 1; i < count; i++)
			{
				int j = (i + 1) % count;
				vecA = surfMesh.coords[indexList[i]].coord - pt1;
				vecB = surfMesh.coords[indexList[j]].coord - pt1;
				// Each fan triangle adds minus its projected xy area times the mean z of its three
				// vertices. The factor (vecA.z + 3·pt1.z + vecB.z) is the sum of those z values.
				// When i reaches count-1, j wraps to 0 and vecB is zero, so that step adds
				// nothing.
				result += -(vecA.x * vecB.y - vecA.y * vecB.x) * (vecA.z + 3.0 * pt1.z + vecB.z) / 6.0;
			}

			return result;
		}

		internal Vector3 GetStaticMoment(MacroMesh surfMesh)
		{
			if (indexList.Length < 3) throw new Exception("Not enough nodes in solid surface for calculating the area");
			Vector3 result = new Vector3(0, 0, 0);

			Vector3 pt1 = new Vector3(surfMesh.coords[indexList[0]].coord);
			int count = indexList.Length;
			Vector3 vecA = new Vector3();
			Vector3 vecB = new Vector3();

			for (int i = 1; i < count; i++)
			{
				int j = (i + 1) % count;
				vecA = surfMesh.coords[indexList[i]].coord - pt1;
				vecB = surfMesh.coords[indexList[j]].coord - pt1;

				// Per axis, the matching component of the cross product is multiplied by
				// x1²+x2²+x3²+x1x2+x1x3+x2x3 over the triangle's vertices and divided by 24.
				result.x += -(vecA.y * vecB.z - vecA.z * vecB.y) * ((vecA.x * vecA.x) + (4.0 * pt1.x * vecA.x) + (vecA.x * vecB.x) + (6.0 * pt1.x * pt1.x) + (vecB.x * vecB.x) + (4.0 * vecB.x * pt1.x)) / 24.0;
				result.y += -(vecA.z * vecB.x - vecA.x * vecB.z) * ((6.0 * pt1.y * pt1.y) + (4.0 * pt1.y * vecA.y) + (vecA.y * vecA.y) + (4.0 * pt1.y * vecB.y) + (vecA.y * vecB.y) + (vecB.y * vecB.y)) / 24.0;
				result.z += -(vecA.x * vecB.y - vecA.y * vecB.x) * ((6.0 * pt1.z * pt1.z) + (4.0 * pt1.z * vecA.z) + (vecA.z * vecA.z) + (4.0 * pt1.z * vecB.z) + (vecA.z * vecB.z) + (vecB.z * vecB.z)) / 24.0;
			}
			return result;
		}

		internal bool IsOnEdge(MacroMesh surfMesh)
		{
			// Triangles cannot bend, so only faces with four or more vertices are tested.
			if (indexList.Length <= 3) return false;
			int startInd = -1;
			Plane basePlane = GetPlane(surfMesh, 0, ref startInd);
			if (basePlane == null) return false;
			for (int i = startInd; i < indexList.Length; )
			{
				Plane tryPlane = GetPlane(surfMesh, i, ref startInd);
				if (tryPlane == null)
				{
					i++;
				}
				else
				{
					// A plane from any later start whose normal differs from the base normal,
					// where the dot product moves more than 0.0001 from 1, means the face bends.
					// An opposite normal also counts as a bend.
					if (Math.Abs(Vector3.DotProduct(basePlane.Normal, tryPlane.Normal) - 1.0) > 0.0001)
					{
						return true;
					}
					// Jumps to the second point just found when it lies ahead; otherwise steps by
					// one so the loop always advances.
					if (startInd > i)
					{
						i = startInd;
					}
					else
					{
						i++;
					}
				}
			}
			return false;
		}

		internal bool IsOnEdge(MacroMesh allFromDetail, Plane basePlane, int startInd, ref bool isNotPlanar)
		{
			int count = indexList.Length;
			Vector3 coord = allFromDetail.coords[indexList[startInd]].coord;

			Vector3 p1 = null;
			int idx = 1;
			// Searches at most count-2 positions backward for the nearest vertex that does not
			// coincide with the start vertex; the second loop searches forward the same way.
			while (idx < count - 1 && p1 == null)
			{
				int ind = (count + startInd - idx) % count;
				if (coord.GetDistanceTo(allFromDetail.coords[indexList[ind]].coord) > 1e-05)
				{
					p1 = allFromDetail.coords[indexList[ind]].coord;
				}
				idx++;
			}
			Vector3 p2 = null;
			if (p1 == null)
			{
				return false;
			}
			else
			{
				idx = 1;
				while (idx < count - 1 && p2 == null)
				{
					int ind = (startInd + idx) % count;
					if (coord.GetDistanceTo(allFromDetail.coords[indexList[ind]].coord) > 1e-05)
					{
						p2 = allFromDetail.coords[indexList[ind]].coord;
					}
					idx++;
				}
				if (p2 == null)
				{
					return false;
				}
			}

			Plane tryPlane = new Plane(p1, coord, p2);
			if (Math.Abs(Vector3.DotProduct(basePlane.Normal, tryPlane.Normal) - 1.0) > 1e-05)
			{
				// Only ever set to true, so the caller must initialise it; the return value is
				// false only when no neighbour was found on one side.
				isNotPlanar = true;
			}
			return true;
		}

		/// <summary>
		/// Deep copy through the copy constructor, so the flags are not carried over.
		/// </summary>
		internal static List<MacroSolidSurface> GetClone(List<MacroSolidSurface> srfList)
		{
			List<MacroSolidSurface> result = new List<MacroSolidSurface>();
			foreach (MacroSolidSurface srf in srfList)
			{
				result.Add(new MacroSolidSurface(srf));
			}
			return result;
		}

		public int IndexOf(int nr)
		{
			for (int i = 0; i < indexList.Length; i++)
			{
				if (indexList[i] == nr) return i;
			}
			return -1;
		}

		public bool ArePointsPlanar(MacroMesh mesh)
		{
			// Returns false when no plane can be formed; vertices must lie within 1e-06 of the
			// plane from GetPlane.
			Plane pl = GetPlane(mesh);
			if (pl == null) return false;
			foreach(int ind in indexList)
			{
				double d = pl.GetDistanceToPoint(mesh.coords[ind].coord);
				if (Math.Abs(d) > 1e-06) return false;
			}
			return true;
		}

		/// <summary>
		/// reverse the orientation of this surface
		/// </summary>
		public void Reverse()
		{
			// Reversing the order flips the sign of the Newell normal and of the volume and moment
			// terms.
			List<int> lst = indexList.ToList();
			lst.Reverse();
			indexList = lst.ToArray();
		}
	}

	/// <summary>
	/// a <see cref="MacroSolidClippedSurface"/> contains the lambda values
	/// specifying the locations on the edges where a surface is cut
	/// </summary>
	public class MacroSolidClippedSurface
	{
		public double[] lambdaList;
		public MacroSolidEdge[] edgeList;
		public object tag;

		public MacroSolidClippedSurface(double[] lambdaList,
			MacroSolidEdge[] edgeList)
		{
			// Both arrays are stored as given, not copied.
			this.lambdaList = lambdaList;
			this.edgeList = edgeList;
		}
	}


}
