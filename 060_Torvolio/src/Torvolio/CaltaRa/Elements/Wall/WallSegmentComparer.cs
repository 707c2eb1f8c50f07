/*
 * Orders segments along the line through their start points, for sorting collinear pieces of a
 * wall side. For example, with seg1 from (0,0) to (1,0) and seg2 from (3,0) to (4,0), the axis is
 * (1,0), which matches seg1's direction, so the result is -1. Opposite directions give 1, anything
 * else gives 0.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	using System;
	using System.Collections;
	using Torvolio.CyMath;
	using Torvolio.PrilaZo;

	public class WallSegmentComparer : IComparer
	{
		public int Compare(object s1, object s2)
		{
			if (!(s1 is WallSegment) || !(s2 is WallSegment)) {
				Logging.Log(this, "Compare", "The objects to compare must be of type 'WallSegment'", LoggingType.Error);
				throw new ArgumentException("The objects to compare must be of type 'WallSegment'");
			}

			WallSegment seg1 = (WallSegment)s1;
			WallSegment seg2 = (WallSegment)s2;
			// A zero-length segment has no direction, so it is reported as equal rather than
			// normalising a zero vector.
			if (Util.NearZero(seg1.Length) || Util.NearZero(seg2.Length)) {
				return 0;
			}

			Vector2 axis = seg2.p1.SubtractNormalized(seg1.p1);
			if (seg1.p2.SubtractNormalized(seg1.p1).NearEqual(axis)) {
				return -1;
			} else if (seg1.p1.SubtractNormalized(seg1.p2).NearEqual(axis)) {
				return 1;
			} else {
				return 0;
			}
		}
	} // Torvolio.CyAEC.Elements.Wall.WallSegmentComparer
} // Torvolio.CyAEC.Elements.Wall
