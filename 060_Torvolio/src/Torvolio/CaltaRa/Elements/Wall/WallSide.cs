namespace Torvolio.CaltaRa.Elements.Wall
{
	using System;
	using Torvolio.CaltaRa.Collections;
	using Torvolio.CyMath;
	using Torvolio.PrilaZo;

	public class WallSide : ICloneable
	{
		#region Protected member data
		private const int SideCount = 4;
		protected BaseWall owner;
		protected WallFaceLocation location;
		protected Vector2 direction;
		protected WallSegmentList segments;
		#endregion

		#region Constructors and destructors
		/// <summary>
		///     Constructs a WallSide object.
		/// </summary>
		/// <param name="wall">            wall.</param>
		/// <param name="p1">              first vertex.</param>
		/// <param name="p2">              second vertex.</param>
		/// <param name="wallFaceLocation">indicate which side.</param>
		public WallSide(
			BaseWall wall,
			Vector2 p1,
			Vector2 p2,
			WallFaceLocation wallFaceLocation)
		{
			Reset(wall, p1, p2, wallFaceLocation);
		}

		/// <summary>
		/// Constructs a WallSide object.
		/// </summary>
		/// <param name="source">The source WallSide object.</param>
		public WallSide(
			WallSide source)
		{
			// The owner and each segment's neighbour links stay shared with the source; only the
			// segment WallSide is pointed to this copy.
			this.owner = source.owner;
			this.location = source.location;
			this.direction = new Vector2(source.direction);
			this.segments = source.segments.Copy();
			foreach (WallSegment seg in this.segments) {
				seg.WallSide = this;
			}
		}
		#endregion

		#region Public methods
		/// <summary>
		///     Resets the WallSide value.
		/// </summary>
		/// <param name="wall">            owner wall.</param>
		/// <param name="p1">              wall vertex p1.</param>
		/// <param name="p2">              wall vertex p2.</param>
		/// <param name="wallFaceLocation">Indicate left or right side.</param>
		public void Reset(
			BaseWall wall,
			Vector2 p1,
			Vector2 p2,
			WallFaceLocation wallFaceLocation)
		{
			this.owner = wall;
			this.location = wallFaceLocation;
			// Resetting throws away any division and leaves one segment running from p1 to p2.
			this.direction = p2.SubtractNormalized(p1);
			AddSegment(p1, p2);
		} // WallSide.Reset

		/// <summary>
		///     Reinitializes the wall side segments.
		/// </summary>
		public void Repair(
			BaseWall wall,
			int wallSideIndex)
		{
			if (wall == null) {
				throw new BaseArgumentNullException("wall");
			}

			if ((wallSideIndex < 0) || (wallSideIndex >= SideCount)) {
				throw new BaseArgumentOutOfRangeException("wallSideIndex");
			}

			// Side i runs from top view corner i to corner i+1, with corner 3 wrapping to corner
			// 0.
			int opposite = (wallSideIndex + 1) % SideCount;
			Reset(wall, wall.TopViewEdges.Points[wallSideIndex], wall.TopViewEdges.Points[opposite], (WallFaceLocation)wallSideIndex);
		} // WallSide.Repair

		/// <summary>
		///     Gets whether or not the wall side is exterior.
		/// </summary>
		/// <returns><c>true</c> if it is outside, otherwise <c>false</c>.</returns>
		public bool IsOutside()
		{
			// A side is outside only if no segment is inside; a side with no segments counts as
			// outside.
			foreach (WallSegment seg in this.segments) {
				if (seg.IsInside) {
					return false;
				}
			}

			return true;
		}

		/// <summary>
		///     Gets a normal of this wall Side.
		/// </summary>
		/// <returns>The normal.</returns>
		public Vector3 GetNormal()
		{
			// The normal comes from the side direction crossed with a vertical vector of wall
			// height, which points away from the side. It is null with no segments or no owner.
			if ((segments.Count == 0) || (this.owner == null)) {
				return null;
			}
			Vector3 dir = new Vector3(direction);
			Vector3 p1 = new Vector3(this.segments[0].p1, 0);
			Vector3 p2 = new Vector3(this.segments[0].p1, owner.Height);
			Vector3 p3 = p2 - p1;
			Vector3 normal = dir.CrossProduct(p3);
			normal.Normalize();
			return normal;
		} // WallSide.GetNormal
		#endregion

		#region Properties
		public BaseWall Owner {
			get { return owner; }
			set { this.owner = value; }
		}

		public WallFaceLocation Location {
			get { return this.location; }
		}

		public Vector2 Direction {
			get { return this.direction; }
		}

		public WallSegmentList Segments {
			get { return this.segments; }
		}

		public WallSegment FirstSegment {
			get {
				if (this.segments.Count == 0) {
					return null;
				}

				return this.segments[0];
			}
		}

		public WallSegment LastSegment {
			get {
				if (this.segments.Count == 0) {
					return null;
				}

				return this.segments[this.segments.Count - 1];
			}
		}
		#endregion

		#region Methods
		public object Clone()
		{
			return new WallSide(this);
		}
		#endregion

		#region Private functions
		private void AddSegment(Vector2 p1, Vector2 p2)
		{
			Vector2 point1 = new Vector2(p1);
			Vector2 point2 = new Vector2(p2);
			if (segments == null) {
				// The list is reused on later resets so outside references to Segments stay valid.
				this.segments = new WallSegmentList(4);
			} else {
				this.segments.Clear();
			}

			// Reads owner.Props, so the owner must be set before this call.
			this.segments.Add(new WallSegment(this, point1, point2, owner.LateralMatID, (double)owner.Props.PanelingThickness[0]));
		}
		#endregion
	} // Torvolio.CyAEC.Elements.Wall.WallSide
} // Torvolio.CyAEC.Elements.Wall
