/*
 * Extends BBox2 with in-place growth and a containment test. The Add overloads widen min and max
 * one axis at a time, and Added does the same on a copy. PointInside counts a point on the border,
 * within Util.NearEqual tolerance, as inside.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;


namespace Torvolio.CyCore.V2D
{
    /// <summary>
    /// Summary description for BoundingBox.
    /// </summary>
    [Serializable()] public class V2DBoundingBox : BBox2
	{
		public V2DBoundingBox ()
		{
		}

		public V2DBoundingBox (BBox2 boundingBox)
			: base (boundingBox)
		{
		}

		public V2DBoundingBox (V2DBoundingBox source)
			: base (source)
		{
		}

		protected V2DBoundingBox (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base (info, context)
		{	
		}
				
		/// <summary>
		/// Each bound moves independently: starting from (0,0)-(10,10), adding (12,-3) lowers min.y
		/// to -3 and raises max.x to 12, giving (0,-3)-(12,10).
		/// </summary>
		public void Add (Vector2 point)
		{	
			if (min.x > point.x) min.x = point.x;
			if (min.y > point.y) min.y = point.y;
			if (max.x < point.x) max.x = point.x;
			if (max.y < point.y) max.y = point.y;
        }

		public void Add (double x, double y)
		{	
			if (min.x > x) min.x = x;
			if (min.y > y) min.y = y;
			if (max.x < x) max.x = x;
			if (max.y < y) max.y = y;
        }

		/// <summary>
		/// Adding the two corners is enough, since together they hold the other box's extremes on
		/// both axes.
		/// </summary>
		public void Add (V2DBoundingBox bBox)
		{	
			Add (bBox.min);
			Add (bBox.max);
		}

		/// <summary>
		/// Leaves this box unchanged and returns the union as a new box.
		/// </summary>
		public V2DBoundingBox Added (V2DBoundingBox bBox)
		{
			V2DBoundingBox newBBox = new V2DBoundingBox (this);
			newBBox.Add (bBox);

			return newBBox;
		}

		public bool PointInside(Vector2 point)
		{	
            if (point == null) throw (new BaseArgumentNullException("point", "BBox2::PointInside"));

			bool pointIsInside = false;

			// This first test is strict, so a point on an edge fails it and falls through to the
			// tolerance checks below.
			pointIsInside = min.x < point.x && point.x < max.x && min.y < point.y && point.y < max.y;

			// Sonderfall: Punkt liegt auf Linie - das gilt nach obiger Abfrage als nicht enthalten
			if (!pointIsInside)
			{
				// Corner case: the point matches one x bound and one y bound; with the box
				// (0,0)-(10,10), the point (10,0) is accepted here.
				pointIsInside = (Util.NearEqual(min.x, point.x) || Util.NearEqual(max.x, point.x)) && (Util.NearEqual(min.y, point.y) || Util.NearEqual(max.y, point.y));

				if (!pointIsInside)
				{
					// Edge case: the point matches one bound and lies strictly between the other
					// pair; (0,5) passes the first check here, while (0,15) fails all of them.
					if (Util.NearEqual(min.x, point.x) && point.y > min.y && point.y < max.y) pointIsInside = true;
					if (Util.NearEqual(max.x, point.x) && point.y > min.y && point.y < max.y) pointIsInside = true;
					if (Util.NearEqual(min.y, point.y) && point.x > min.x && point.x < max.x) pointIsInside = true;
					if (Util.NearEqual(max.y, point.y) && point.x > min.x && point.x < max.x) pointIsInside = true;
				}
			}

			return pointIsInside;
		}

		public override void GetObjectData (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
		}
	}

}
