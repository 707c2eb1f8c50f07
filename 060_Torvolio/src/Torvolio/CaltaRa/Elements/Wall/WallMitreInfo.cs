namespace Torvolio.CaltaRa.Elements.Wall
{
	using System;
	using System.Runtime.Serialization;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.PrilaZo;
	using Torvolio.CyMath.Geo2D;

	/// <summary>
	/// Mitre data at one end of a wall.
	/// </summary>
	[Serializable]
	public class WallMitreInfo : ICloneable, ISerializable
	{
		#region Private member data
		private Vector3 posAxis; // Position of the mitre on the wall center line.
		private double offset; // Offset between both wall side ends along the wall direction.
		private double depth; // The wall thickness the mitre was calculated for.
		#endregion

		/// <summary>
		///     This constructor takes account of the previously updated walls mitres
		///     to build an updated mitre.
		/// </summary>
		/// <param name="wall">    The wall. </param>
		/// <param name="wallEnd"> <c>true</c> to wall end.</param>
		public WallMitreInfo(
			BaseWall wall,
			bool wallEnd)
		{
			// Starts at a default vector so PosAxis is never null, even when no wall is given and
			// the offset stays zero.
			posAxis = new Vector3();
			if (wall == null) {
				return;
			}

			Vector3 rightSide = new Vector3();
			Vector3 leftSide = new Vector3();
			// The right side runs from wall start to wall end, so at the end its last segment's p2
			// is the corner and at the start its first segment's p1.
			int nSegments = wall.WallSides[WallSideType.Right].Segments.Count;
			if (wallEnd) {
				WallSegment seg = wall.WallSides[WallSideType.Right].Segments[nSegments - 1];
				rightSide.x = seg.p2.x;
				rightSide.y = seg.p2.y;
				rightSide.z = wall.CenterLine.p2.z;
			} else {
				WallSegment seg = wall.WallSides[WallSideType.Right].Segments[0];
				rightSide.x = seg.p1.x;
				rightSide.y = seg.p1.y;
				rightSide.z = wall.CenterLine.p1.z;
			}

			// The left side runs the opposite way, so the wall end corner is its first segment's
			// p1 and the start corner is its last segment's p2.
			nSegments = wall.WallSides[WallSideType.Left].Segments.Count;
			if (wallEnd) {
				WallSegment seg = wall.WallSides[WallSideType.Left].Segments[0];
				leftSide.x = seg.p1.x;
				leftSide.y = seg.p1.y;
				leftSide.z = wall.CenterLine.p2.z;
			} else {
				WallSegment seg = wall.WallSides[WallSideType.Left].Segments[nSegments - 1];
				leftSide.x = seg.p2.x;
				leftSide.y = seg.p2.y;
				leftSide.z = wall.CenterLine.p1.z;
			}

			// Calculate the position vector
			IntersectionResult res = new Line3(leftSide, rightSide).Intersection(wall.CenterLine);
			// The line through both side corners meets the center line at the mitre position; if
			// it does not intersect, the plain center line endpoint is used.
			if (res.IsIntersecting) {
				this.posAxis.CopyValuesFrom(res.Intersection3);
			} else {
				if (wallEnd) {
					this.posAxis.CopyValuesFrom(wall.CenterLine.p2);
				} else {
					this.posAxis.CopyValuesFrom(wall.CenterLine.p1);
				}
			}

			// Rezero the points and rotate them to reveal the axis offset
			Vector3 direction = (Vector3)wall.Direction.Clone();
			// Shifting to the axis point and rotating by the wall angle turns the wall direction
			// into +x, so the x difference of the corners is the along-wall offset.
			leftSide.x -= this.posAxis.x;
			leftSide.y -= this.posAxis.y;
			rightSide.x -= this.posAxis.x;
			rightSide.y -= this.posAxis.y;
			double rotationAngle = 0;
			// A vertical or zero direction has no usable Atan2, so no rotation is applied.
			if ((Util.Abs(direction.x) > 0.00001) || (Util.Abs(direction.y) > 0.00001)) {
				rotationAngle = Util.Atan2(direction.y, direction.x);
			}

			leftSide.RotateZ(-rotationAngle);
			rightSide.RotateZ(-rotationAngle);
			this.depth = wall.Thickness;
			// Example: after rotation left corner x = 0.15 and right corner x = -0.15 give offset
			// 0.3; a square end gives 0 and HasMitre is false.
			this.offset = leftSide.x - rightSide.x;
		}

		/// <summary>
		/// Constructs an instance.
		/// </summary>
		/// <param name="srcInfo">Contains source data to use.</param>
		public WallMitreInfo(
			WallMitreInfo srcInfo)
		{
			if (srcInfo == null) {
				throw new BaseArgumentNullException("srcInfo");
			}

			this.posAxis = new Vector3(srcInfo.posAxis);
			this.offset = srcInfo.offset;
			this.depth = srcInfo.depth;
		}

		/// <summary>
		/// Custom property serialization constructor.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" />.</param>
		/// <param name="context">The <see cref="StreamingContext" />.</param>
		protected WallMitreInfo(
			SerializationInfo info,
			StreamingContext context)
		{
			this.posAxis = (Vector3)info.GetValue("posAxis", typeof(Vector3));
			this.offset = (double)info.GetValue("offset", typeof(double));
			this.depth = (double)info.GetValue("depth", typeof(double));
		}

		public virtual object Clone()
		{
			return new WallMitreInfo(this);
		}

		public virtual void GetObjectData(
			SerializationInfo info,
			StreamingContext context)
		{
			info.AddValue("posAxis", this.posAxis);
			info.AddValue("offset", this.offset);
			info.AddValue("depth", this.depth);
		}

		public bool HasMitre {
			// Offsets under 0.00001 count as a square end.
			get { return !Util.NearZero(this.offset, 0.00001); }
		}

		public double MitreAxisLength {
			// The center line lies halfway through the thickness, so it takes half the
			// side-to-side offset.
			get { return 0.5 * this.offset; }
		}

		public Vector3 PosAxis {
			get { return this.posAxis; }
		}

		public virtual void CopyValuesTo(
			WallMitreInfo destination)
		{
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}

			if (destination == this) {
				return;
			}

			destination.CopyValuesFrom(this);
		}

		public virtual void CopyValuesFrom(
			WallMitreInfo source)
		{
			if (source == null) {
				throw new BaseArgumentNullException("source");
			}

			if (source == this) {
				return;
			}

			// Covers an instance whose posAxis was never set, so the copy gets its own vector
			// rather than sharing the source's.
			if (this.posAxis == null) {
				this.posAxis = new Vector3(source.posAxis);
			} else {
				this.posAxis.CopyValuesFrom(source.posAxis);
			}

			this.offset = source.offset;
			this.depth = source.depth;
		}

		public double GetMitreOffset(
			double offsetDepth,
			double rabbetDepth,
			double parentDepth)
		{
			// The difference between the mitre at the offset depth and at the rabbet depth is the
			// extra length between those two layers.
			double mitreStart = GetMitreLength(rabbetDepth, parentDepth);
			double mitreRequired = GetMitreLength(offsetDepth, parentDepth);
			return mitreRequired - mitreStart;
		}

		/// <summary>
		/// Gives the mitre length still to go from rabbetDepth to the far face of a wall of
		/// thickness parentDepth.
		/// </summary>
		public double GetMitreLength(
			double rabbetDepth,
			double parentDepth)
		{
			// Evaluate the full mitre length
			double fullMitreLength = this.offset;
			// The offset is scaled linearly for a different thickness. Example: offset 0.3 at
			// depth 0.3 scaled to parentDepth 0.6 gives 0.6.
			if (!Util.NearEqual(this.depth, parentDepth)) {
				// Adjust to new depth
				fullMitreLength = this.offset / this.depth * parentDepth;
			}

			// Calculate how much mitre required
			return fullMitreLength / parentDepth * (parentDepth - rabbetDepth);
		}

		public Plane CreateMitrePlane(
			bool invertNormal)
		{
			// In the rotated frame the mitre runs from (0,0) to (offset, depth), so (depth,
			// -offset) is perpendicular to it.
			Vector3 normal = new Vector3(this.depth, -this.offset, 0);
			normal.Normalize();
			if (invertNormal) {
				normal.Invert();
			}

			return new Plane(normal, this.posAxis);
		}

		/// <summary>
		///     Gets the Axis connecting the two Mitres on its Origin.
		/// </summary>
		/// <param name="infoLeft">    The Left WallMitreInfo.</param>
		/// <param name="infoRight">   The Right WallMitreInfo.</param>
		/// <param name="openingWidth">The opening width.</param>
		/// <param name="parentDepth"> The parent distance.</param>
		/// <param name="depth">       The Depth.</param>
		/// <returns>The calculated axis with mitre.</returns>
		public static Line2 GetAxisWithMitre(
			WallMitreInfo infoLeft,
			WallMitreInfo infoRight,
			double openingWidth,
			double parentDepth,
			double depth)
		{
			// With both mitres the correction is the gap between the layer mitre and the axis
			// mitre, negated for positive mitres so each end of the axis moves the matching way.
			if ((infoLeft != null) && (infoRight != null)) {

				double wMitre1 = infoLeft.GetMitreLength(depth, parentDepth);
				double wMitre2 = infoRight.GetMitreLength(depth, parentDepth);
				double wMitreDif1 = Util.Abs(wMitre1) - Util.Abs(infoLeft.MitreAxisLength);
				if (wMitre1 > 0) {
					wMitreDif1 *= -1;
				}

				double wMitreDif2 = Util.Abs(wMitre2) - Util.Abs(infoRight.MitreAxisLength);
				if (wMitre2 > 0) {
					wMitreDif2 *= -1;
				}

				// The axis is centered on zero along x, and each end is moved by its own mitre
				// correction.
				return new Line2(-(0.5) * openingWidth + wMitreDif1, 0, (0.5) * openingWidth + wMitreDif2, 0);
			} else if (infoLeft != null) {
				double wMitre1 = infoLeft.GetMitreLength(depth, parentDepth);
				double wMitreDif1 = wMitre1 - infoLeft.MitreAxisLength;
				// With one mitre only its end is corrected, using the signed difference without
				// taking absolute values.
				return new Line2(-(0.5 * openingWidth) - wMitreDif1, 0, 0.5 * openingWidth, 0);
			} else if (infoRight != null) {
				double wMitre1 = infoRight.GetMitreLength(depth, parentDepth);
				double wMitreDif1 = wMitre1 - infoRight.MitreAxisLength;
				return new Line2(-(0.5 * openingWidth), 0, 0.5 * openingWidth - wMitreDif1, 0);
			}

			// Returns null when neither mitre is given.
			return null;
		} // WallMitreInfo.GetAxisWithMitre
	} // Torvolio.CyAEC.Elements.Wall.WallMitreInfo
}
