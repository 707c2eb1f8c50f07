/*
 * A fixed group of four wall sides, one per edge of the wall's top-view outline, indexed by number
 * or by WallSideType. Update creates or resets side i from outline points i and (i+1)%4. The Owner
 * setter and the copy constructor touch all four slots, while IsEmpty and the Owner getter look
 * only at slot 0.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	using System;
	using System.Collections;

	public class WallSideArray : ICloneable, IEnumerable
	{
		private readonly WallSide[] array = new WallSide[4];

		/// <summary>
		///     Constructs an empty WallSideArray object.
		/// </summary>
		public WallSideArray()
		{
		}

		public WallSideArray(
			WallSideArray source)
		{
			// Each side is copied separately, so the source is expected to have all four sides
			// filled.
			for (int i = 0; i < this.array.Length; ++i) {
				this.array[i] = new WallSide(source[i]);
			}
		}

		public BaseWall Owner {
			get {
				if (this.array.Length == 0) {
					return null;
				}
				if (this.array[0] != null) {
					return this[0].Owner;
				}

				return null;
			}
			set {
				// Every slot is written, so all four sides must exist before the owner is set.
				for (int i = 0; i < this.array.Length; ++i) {
					this[i].Owner = value;
				}
			}
		}

		public bool IsEmpty {
			get {
				if (this.array.Length == 0) {
					return true;
				}

				// Checking slot 0 is enough because Update always fills all four slots together.
				return this.array[0] == null;
			}
		}

		public object Clone()
		{
			return new WallSideArray(this);
		}

		public IEnumerator GetEnumerator()
		{
			return new WallSideArrayEnumerator(this);
		}

		public void Update(
			BaseWall wall)
		{
			// For example, side 3 runs from point 3 back to point 0. Sides that already exist are
			// reset in place, so references held elsewhere stay valid.
			for (int i = 0; i < 4; ++i) {
				int j = (i + 1) % 4;

				if (this.array[i] == null) {
					this.array[i] = new WallSide(
									wall,
									wall.TopViewEdges.Points[i],
									wall.TopViewEdges.Points[j],
									(WallFaceLocation)i);
				} else {
					this.array[i].Reset(
									wall,
									wall.TopViewEdges.Points[i],
									wall.TopViewEdges.Points[j],
									(WallFaceLocation)i);
				}
			}
		}

		public virtual WallSide this[int index] {
			get { return this.array[index]; }
		}

		public virtual WallSide this[WallSideType type] {
			// The enum's integer value is used as the slot index.
			get { return this[(int)type]; }
		}
	} // Torvolio.CyAEC.Elements.Wall.WallSideArray
} // Torvolio.CyAEC.Elements.Wall
