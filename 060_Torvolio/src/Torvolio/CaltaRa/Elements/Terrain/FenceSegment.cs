using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using System;
using System.Runtime.Serialization;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	/// Derives from "RailingSegment"
	/// </summary>
	[Serializable]
	public class FenceSegment : RailingSegment
	{
		/// <summary>
		/// Initializes a new instance using the specified segment size.
		/// </summary>
		/// <param name="size">The segment size.</param>
		/// <param name="segmentLine">The line of the segment.</param>
		/// <param name="index">The segment index.</param>
		/// <param name="pathIndex">The index of the path.</param>
		/// <param name="parentProps">The properties of the parent railing.</param>
		/// <param name="segPos">The position of the segment.</param>
		public FenceSegment(Vector3 size, Line3 segmentLine, int index, int pathIndex, BaseRailingProperties parentProps, SegmentPosition segPos)
			: base( size, segmentLine, index, pathIndex, parentProps, segPos)
		{}

		/// <summary>
		/// Clone constructor
		/// </summary>
		/// <param name="source">The segment to copy.</param>
		public FenceSegment(RailingSegment source)
			: base(source)
		{ }

		/// <summary>
		/// Deserialization constructor
		/// </summary>
		/// <param name="info">The serialization info.</param>
		/// <param name="context">The streaming context.</param>
		public FenceSegment(SerializationInfo info, StreamingContext context) : base(info, context)
		{}

		/// <summary>
		/// Clone
		/// </summary>
		/// <returns>A copy of this segment.</returns>
		public override object Clone()
		{
			// The clone is a FenceSegment, so copies keep this type rather than falling back to a
			// plain railing segment.
			return new FenceSegment(this);
		}
	}
}
