using System;

namespace ae
{
	/// <summary>
	/// A typed list of rafter pairs.
	/// </summary>
	class RafterPairList : System.Collections.CollectionBase
	{
		public int Add(RafterPair pair)
		{
			return List.Add(pair);
		}

		public void AddRange(RafterPairList pairs)
		{
			foreach (RafterPair pair in pairs)
			{
				List.Add(pair);
			}
		}

		public RafterPair this[int i]
		{
			get { return (RafterPair)List[i]; }
			set { List[i] = value; }
		}

		/// <summary>
		/// The pair whose plane holds the point within tolerance, or null.
		/// </summary>
		public RafterPair Find(Torvolio.CyMath.Vector3 point, double tolerance)
		{
			foreach (RafterPair pair in List)
			{
				Torvolio.CyMath.Vector3 planePoint = pair.mPlane.Point;
				double lambda = Torvolio.CyMath.Vector3.GetLambdaPlumb(planePoint, planePoint + pair.mPlane.Normal, point);
				if (Math.Abs(lambda) < tolerance)
					return pair;
			}
			return null;
		}
	}
}
