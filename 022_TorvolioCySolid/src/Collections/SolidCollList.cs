using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.SceneGraph;

namespace Torvolio.CySolid.Collections
{
	/// <summary>
	/// List of solids. The list owns the kernel solids it holds only as far as ClearAndDispose
	/// releases them; Copy gives independent clones.
	/// </summary>
	[Serializable]
	public class SolidCollList : BaseList<Solid>
	{
		public SolidCollList()
		{
		}

		public SolidCollList(int capacity)
			: base(capacity)
		{
		}

		/// <summary>
		/// Holds the same solids as the source (no clones).
		/// </summary>
		public SolidCollList(IEnumerable<Solid> source)
		{
			if (source != null)
			{
				this.AddRange(source);
			}
		}

		protected SolidCollList(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// A new list with a clone of every solid; null entries stay null.
		/// </summary>
		public SolidCollList Copy()
		{
			SolidCollList copy = new SolidCollList(this.Count);
			foreach (Solid solid in this)
			{
				copy.Add(solid != null ? (Solid)solid.Clone() : null);
			}
			return copy;
		}

		/// <summary>
		/// Moves every solid of the list; null entries are skipped.
		/// </summary>
		public void Translate(Vector3 translationVector)
		{
			foreach (Solid solid in this)
			{
				if (solid != null)
				{
					solid.Translate(translationVector);
				}
			}
		}

		/// <summary>
		/// Turns every solid of the list about the axis through center (angle in radians); null
		/// entries are skipped.
		/// </summary>
		public void Rotate(Vector3 center, Vector3 axis, double angle)
		{
			foreach (Solid solid in this)
			{
				if (solid != null)
				{
					solid.Rotate(center, axis, angle);
				}
			}
		}

		/// <summary>
		/// The box around all solids of the list (empty for a list without solids); null entries
		/// and solids without bounds are skipped.
		/// </summary>
		public IBounds GetBounds()
		{
			BoundingBox bounds = new BoundingBox();
			foreach (Solid solid in this)
			{
				IBounds solidBounds = solid != null ? solid.GetBounds() : null;
				if (solidBounds != null && !solidBounds.Empty)
				{
					bounds.AddBounds(solidBounds);
				}
			}
			return bounds;
		}

		/// <summary>
		/// Subtracts the clip solids from every solid of the list (see Solid.SubtractSolids);
		/// null entries are skipped.
		/// </summary>
		public void SubtractSolids(SolidCollList clipSolids)
		{
			foreach (Solid solid in this)
			{
				if (solid != null)
				{
					solid.SubtractSolids(clipSolids);
				}
			}
		}

		/// <summary>
		/// Releases the kernel solid of every entry, then empties the list.
		/// </summary>
		public void ClearAndDispose()
		{
			foreach (Solid solid in this)
			{
				if (solid != null)
				{
					solid.Dispose();
				}
			}
			this.Clear();
		}
	}
}
