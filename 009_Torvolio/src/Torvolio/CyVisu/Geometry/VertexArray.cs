using System;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyVisu.Geometry
{
	/// <summary>
	/// Data structure used to store a list of vertices as parallel value-type objects (no instances)
	/// </summary>
	/// <remarks>
	/// The VertexArray doesn't actually store objects but sequences of floaty values.
	/// The reason for doing this is dictated by the fact that OpenGl uses vertex data in raw format.<br/>
	/// To be precise VertexArray stores data in three different sequences.<ul>
	/// <li>The Position sequence,</li>
	/// <li>the Normal sequence</li>
	/// <li>and the texture coordinates sequence</li>
	/// </ul>
	/// </remarks>
	[Serializable]
	public class VertexArray
	{
		/// <summary>
		/// Data is stored as parallel arrays: three floats per vertex for positions and normals and
		/// two for texture coordinates, so vertex i starts at 3*i or 2*i. Values are narrowed to
		/// float when stored.
		/// </summary>
		private float[] positions;
		private float[] normals;
		private float[] texCoords;
		/// <summary>
		/// capacity is the number of vertex slots allocated, and count is the number of slots in
		/// use. There are count ≤ capacity slots.
		/// </summary>
		private int capacity;
		private int count;

		/// <summary>
		/// Clones a vertex array instance
		/// </summary>
		public VertexArray Clone()
		{
			VertexArray target = new VertexArray();
			if (positions != null)
				target.positions = (float[])positions.Clone();
			if (normals != null)
				target.normals = (float[])normals.Clone();
			if (texCoords != null)
				target.texCoords = (float[])texCoords.Clone();
			target.capacity = this.capacity;
			target.count = this.count;
			return target;
		}

		/// <summary>
		/// Gets a vertex form the list at the specified index.
		/// </summary>
		public Vertex GetItem(int index)
		{
			Vertex result;
			result.x = positions[index * 3];
			result.y = positions[index * 3 + 1];
			result.z = positions[index * 3 + 2];
			result.nx = normals[index * 3];
			result.ny = normals[index * 3 + 1];
			result.nz = normals[index * 3 + 2];
			result.u = texCoords[index * 2];
			result.v = texCoords[index * 2 + 1];
			return result;
		}

		/// <summary>
		/// Puts a vertex in in the list at the specified index.
		/// </summary>
		public void PutItem(int index, ref Vertex vtx)
		{
			positions[index * 3] = (float)vtx.x;
			positions[index * 3 + 1] = (float)vtx.y;
			positions[index * 3 + 2] = (float)vtx.z;
			normals[index * 3] = (float)vtx.nx;
			normals[index * 3 + 1] = (float)vtx.ny;
			normals[index * 3 + 2] = (float)vtx.nz;
			texCoords[index * 2] = (float)vtx.u;
			texCoords[index * 2 + 1] = (float)vtx.v;
		}

		/// <summary>
		/// Sets the capacity of the lists storage vectors.
		/// </summary>
		private void Resize(int newCapacity)
		{
			if (newCapacity == capacity)
				return;
			// Allocating from empty does not copy anything.
			if (capacity == 0)
			{
				positions = new float[newCapacity * 3];
				normals = new float[newCapacity * 3];
				texCoords = new float[newCapacity * 2];
				capacity = newCapacity;
			}
			else
			{
				if (newCapacity == 0)
				{
					Clear();
					return;
				}
				float[] pos = new float[newCapacity * 3];
				float[] nor = new float[newCapacity * 3];
				float[] tex = new float[newCapacity * 2];
				if (count > 0)
				{
					// Shrinking below count drops the trailing vertices.
					if (count <= newCapacity)
					{
						Array.Copy(positions, pos, count * 3);
						Array.Copy(normals, nor, count * 3);
						Array.Copy(texCoords, tex, count * 2);
					}
					else
					{
						Array.Copy(positions, pos, newCapacity * 3);
						Array.Copy(normals, nor, newCapacity * 3);
						Array.Copy(texCoords, tex, newCapacity * 2);
						count = newCapacity;
					}
				}//if
				positions = pos;
				normals = nor;
				texCoords = tex;
				capacity = newCapacity;
			}
		}

		/// <summary>
		/// Allocated more space in the lists storage vectors.
		/// </summary>
		private void Grow()
		{
			int delta = 0;
			// The growth step is 64 up to a capacity of 256, then 256 up to 1024, and a quarter of
			// the capacity beyond that. For example, 0 grows to 64 and 2048 grows to 2560.
			if (capacity > 1024)
				delta = capacity / 4;
			else
			{
				if (capacity > 256)
					delta = 256;
				else
					delta = 64;
			}
			Resize(capacity + delta);
		}

		/// <summary>
		/// Gets the number of elements in the list
		/// </summary>
		public int Count { get { return count; } }

		/// <summary>
		///  Appends the specified vertex to the end of the list
		/// </summary>
		/// <param name="vtx">Vertex to add</param>
		/// <returns>The index on which the vertex was added</returns>
		public int Add(ref Vertex vtx)
		{
			if (count == capacity)
				Grow();
			PutItem(count, ref vtx);
			count++;
			return count - 1;
		}

		/// <summary>
		/// Inserts the specified vertex on the given position.
		/// </summary>
		/// <param name="idx">Index where to insert</param>
		/// <param name="vtx">Vertex to insert</param>
		/// <exception cref="IndexOutOfRangeException">The idx argument is invalid</exception>
		public void Insert(int idx, ref Vertex vtx)
		{
			if (idx < 0 || idx > count)
				throw new BaseArgumentOutOfRangeException("idx");
			// Grows first so that the one-slot shift has room. Array.Copy handles the overlapping
			// move correctly.
			if (count >= capacity)
				Grow();
			if (idx < count)
			{
				Array.Copy(positions, idx * 3, positions, (idx + 1) * 3, (count - idx) * 3);
				Array.Copy(normals, idx * 3, normals, (idx + 1) * 3, (count - idx) * 3);
				Array.Copy(texCoords, idx * 2, texCoords, (idx + 1) * 2, (count - idx) * 2);
			}
			PutItem(idx, ref vtx);
			count++;
		}

		/// <summary>
		/// Resets the number of elements in the list to zero, keeping the storage.
		/// </summary>
		public void Reset() { count = 0; }// Reset

		/// <summary>
		/// Releases every element from this list, destroying all referenced objects.
		/// </summary>
		public void Clear()
		{
			positions = null;
			normals = null;
			texCoords = null;
			capacity = 0;
			count = 0;
		}// Clear

		/// <summary>
		/// Compares two items, comparison based on position, texture coords and normal. Returns -1 if a&lt;b, 0 if a==b, 1 if a&gt;b
		/// </summary>
		private int Compare(int a, int b)
		{
			// The order matches Vertex.CompareTo: position, then texture coordinates, then normal.
			// Differences are taken in float.
			for (int i = 0; i < 3; i++)
			{
				float d = positions[a * 3 + i] - positions[b * 3 + i];
				if (d < -Vertex.Eps0)
					return -1;
				if (d > Vertex.Eps0)
					return 1;
			}

			for (int i = 0; i < 2; i++)
			{
				float dt = texCoords[a * 2 + i] - texCoords[b * 2 + i];
				if (dt < -Vertex.Eps0)
					return -1;
				if (dt > Vertex.Eps0)
					return 1;
			}

			for (int i = 0; i < 3; i++)
			{
				float dn = normals[a * 3 + i] - normals[b * 3 + i];
				if (dn < -Vertex.Eps0)
					return -1;
				if (dn > Vertex.Eps0)
					return 1;
			}
			return 0;
		}

		/// <summary>
		/// Compares an item with a vertex, comparison based on position, texture coords and normal. Returns -1 if a&lt;b, 0 if a==b, 1 if a&gt;b
		/// </summary>
		private int Compare(int a, ref Vertex b)
		{
			double d = positions[a * 3] - b.x;
			if (d < -Vertex.Eps0)
				return -1;
			if (d > Vertex.Eps0)
				return 1;
			d = positions[a * 3 + 1] - b.y;
			if (d < -Vertex.Eps0)
				return -1;
			if (d > Vertex.Eps0)
				return 1;
			d = positions[a * 3 + 2] - b.z;
			if (d < -Vertex.Eps0)
				return -1;
			if (d > Vertex.Eps0)
				return 1;

			d = texCoords[a * 2] - b.u;
			if (d < -Vertex.Eps0)
				return -1;
			if (d > Vertex.Eps0)
				return 1;
			d = texCoords[a * 2 + 1] - b.v;
			if (d < -Vertex.Eps0)
				return -1;
			if (d > Vertex.Eps0)
				return 1;

			d = normals[a * 3] - b.nx;
			if (d < -Vertex.Eps0)
				return -1;
			if (d > Vertex.Eps0)
				return 1;
			d = normals[a * 3 + 1] - b.ny;
			if (d < -Vertex.Eps0)
				return -1;
			if (d > Vertex.Eps0)
				return 1;
			d = normals[a * 3 + 2] - b.nz;
			if (d < -Vertex.Eps0)
				return -1;
			if (d > Vertex.Eps0)
				return 1;
			return 0;
		}

		/// <summary>
		/// Sorts the items between positions a and b (inclusive) using Quick Sort
		/// </summary>
		private void QuickSort(int a, int b)
		{
			int i = a;
			int j = b;
			Vertex vi;
			// The pivot is copied out by value, because swaps during partitioning may move the
			// middle slot.
			Vertex vm = GetItem((a + b) / 2);

			while (i <= j)
			{
				while (Compare(i, ref vm) < 0)
					i++;
				while (Compare(j, ref vm) > 0)
					j--;
				if (i <= j)
				{
					vi = GetItem(i);
					Vertex vj = GetItem(j);
					PutItem(i, ref vj);
					PutItem(j, ref vi);
					i++;
					j--;
				}
			}
			if (a < j)
				QuickSort(a, j);
			if (i < b)
				QuickSort(i, b);
		}

		/// <summary>
		/// Sorts the vertices in this array using Quick Sort to supply them to <code>this.IndexOfSorted()</code> method.
		/// </summary>
		public void Sort()
		{
			if (count > 1)
				QuickSort(0, count - 1);
		}

		/// <summary>
		/// Gets the index of the vertex in this array equal to the value of the argument
		/// </summary>
		/// <param name="vtx">Vertex object to look for</param>
		/// <param name="eps0">The eps0 to use (the desired precision)</param>
		/// <returns>The matching index, -1 if not found</returns>
		public int IndexOf(ref Vertex vtx, double eps0)
		{
			for (int i = 0; i < count; i++)
			{
				// This is a linear scan with tolerance that returns the first match, so it works
				// on unsorted arrays. Its field order differs from the sort order, but that does
				// not matter for an equality test.
				if (positions[i * 3] + eps0 < vtx.x)
					continue;
				if (vtx.x + eps0 < positions[i * 3])
					continue;
				if (positions[i * 3 + 1] + eps0 < vtx.y)
					continue;
				if (vtx.y + eps0 < positions[i * 3 + 1])
					continue;
				if (positions[i * 3 + 2] + eps0 < vtx.z)
					continue;
				if (vtx.z + eps0 < positions[i * 3 + 2])
					continue;
				if (normals[i * 3] + eps0 < vtx.nx)
					continue;
				if (vtx.nx + eps0 < normals[i * 3])
					continue;
				if (normals[i * 3 + 1] + eps0 < vtx.ny)
					continue;
				if (vtx.ny + eps0 < normals[i * 3 + 1])
					continue;
				if (normals[i * 3 + 2] + eps0 < vtx.nz)
					continue;
				if (vtx.nz + eps0 < normals[i * 3 + 2])
					continue;
				if (texCoords[i * 2] + eps0 < vtx.u)
					continue;
				if (vtx.u + eps0 < texCoords[i * 2])
					continue;
				if (texCoords[i * 2 + 1] + eps0 < vtx.v)
					continue;
				if (vtx.v + eps0 < texCoords[i * 2 + 1])
					continue;
				return i;
			}// for i
			return -1;
		}// IndexOf

		/// <summary>
		/// Gets the index of the vertex in this array having the position
		/// equal to the one of the vertex passed as an argument
		/// </summary>
		/// <param name="vtx">Vertex location to look for</param>
		/// <param name="eps0">The eps0 to use (the desired precision)</param>
		/// <returns>The matching index, -1 if not found</returns>
		public int IndexOf(Vector3 vtx, double eps0)
		{
			for (int i = 0; i < count; i++)
			{
				if (positions[i * 3] + eps0 < vtx.x)
					continue;
				if (vtx.x + eps0 < positions[i * 3])
					continue;
				if (positions[i * 3 + 1] + eps0 < vtx.y)
					continue;
				if (vtx.y + eps0 < positions[i * 3 + 1])
					continue;
				if (positions[i * 3 + 2] + eps0 < vtx.z)
					continue;
				if (vtx.z + eps0 < positions[i * 3 + 2])
					continue;
				return i;
			}// for i
			return -1;
		}// IndexOf


		/// <summary>
		/// Gets the index of the vertex in this array equal to the value of the argument, the list assuming to be sorted.
		/// </summary>
		/// <param name="vtx">Vertex object to look for</param>
		/// <returns>The matching index</returns>
		/// <remarks>
		/// This method assumes that the elements are properly sorted and doesn't works with unsorted arrays
		/// </remarks>
		public int IndexOfSorted(ref Vertex vtx)
		{
			// Lower-bound search over the full comparison order, with the fixed tolerance Eps0. An
			// empty array reads no slot.
			int left = 0, right = count, mid;
			while (left < right)
			{
				mid = (left + right) >> 1;
				if (Compare(mid, ref vtx) >= 0)
					right = mid;
				else
					left = mid + 1;
			}
			if (left < count && Compare(left, ref vtx) == 0)
				return left;
			// If there is no match, the result is the complement of the insertion point, which is
			// always negative.
			return ~left;
		}// IndexOfSorted

		/// <summary>
		/// Gets the index of the vertex in this array equal to the value of the argument, the list assuming to be sorted.
		/// </summary>
		/// <param name="vtx">The position to seek for</param>
		/// <param name="eps0">The eps0 value to use</param>
		/// <returns>The matching index or the bitwise not of the next index in list greater than the searched element</returns>
		public int IndexOfSorted(Vector3 vtx, double eps0)
		{
			// Classic binary search on position only, with the caller's tolerance. The array must
			// be sorted by an order that agrees with position-first comparison, which Sort
			// provides.
			int left = 0, right = count - 1, mid;

			while (left <= right)
			{
				mid = (left + right) >> 1; // compute average of left + right > determines middle list item
				Vertex c = GetItem(mid);
				int x = c.CompareTo(vtx, eps0);
				if (x == 0)
				{
					return mid;
				}
				if (x < 0)
				{
					left = mid + 1; //if less than search key then discard left half of list.
				}
				else
				{
					right = mid - 1; //else discard right half of list
				}
			} // while
			return ~left; // return ~ means the place where this element would be if it were present in this collection
		}// IndexOfSorted

		/// <summary>
		/// Removes the duplicates from the array
		/// <para>IMPORTANT NOTE: The array is assumed to be sorted before calling this method. 
		/// Use Sort() method to sort.</para>
		/// </summary>
		public void UniqueSorted()
		{
			var temp = new VertexArray();
			for (int i = 0; i < count; i++)
			{
				Vertex v = GetItem(i);
				temp.Add(ref v);
				// Skips the vertices that match the kept one by advancing i, so a run of
				// duplicates is reduced to its first element. Matching is always against element i
				// as it moves, so a chain of near-equal values can merge further than eps0 from
				// the kept vertex.
				for (int j = i + 1; j < count; j++)
				{
					if (Compare(i, j) != 0)
						break;
					i++;
				}
			}
			// Takes over the temporary array's storage instead of copying it. The temporary is
			// discarded.
			this.Clear();
			this.positions = temp.positions;
			this.normals = temp.normals;
			this.texCoords = temp.texCoords;
			this.count = temp.count;
			this.capacity = temp.capacity;
		}// UniqueSorted

		/// <summary>
		/// Gets the index of the vertex nearest to he specified position in this array
		/// </summary>
		/// <param name="vtx">Location to match</param>
		/// <returns>The index of the nearest vertex in this list</returns>
		public int NearestVertex(Vector3 vtx)
		{
			int nearest = -1;
			// Squared distances are compared, so no square root is needed. An empty array returns
			// -1.
			double minDist = 1e+30;
			for (int i = 0; i < count; i++)
			{
				double dx = vtx.x - positions[i * 3];
				double dy = vtx.y - positions[i * 3 + 1];
				double dz = vtx.z - positions[i * 3 + 2];
				double d = dx * dx + dy * dy + dz * dz;
				if (d < minDist)
				{
					nearest = i;
					minDist = d;
				}
			}
			return nearest;
		}// NearestVertex

		/// <summary>
		/// Gets the vector that stores the position of the vertices
		/// </summary>
		public float[] Vertices { get { return positions; } }
		/// <summary>
		/// Gets the vector that stores the normals of the vertices
		/// </summary>
		public float[] Normals { get { return normals; } }
		/// <summary>
		/// Gets the vector that stores the texture coords of the vertices
		/// </summary>
		public float[] TexCoords { get { return texCoords; } }
	}
}// end of namespace Torvolio.CyVisu.Geometry
