/*
 * Orders BStory objects by ascending Level for non-generic sorting: levels that Util.NearEqual
 * treats as equal count as ties, and an argument that is not a BStory raises an exception.
 */
using System.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Calc.Estimation
{	
	internal class PathKeyComparer : IComparer
	{
		public int Compare(object obj1, object obj2)
		{
			BStory bStoryX = obj1 as BStory;
			BStory bStoryY = obj2 as BStory;

			if (bStoryX == null)
				throw new BaseArgumentException(
					string.Format(
					  "The objects to compare must be of type 'BStory'! (obj1 is {0})",
					  obj1.GetType().AssemblyQualifiedName));

			if (bStoryY == null)
				throw new BaseArgumentException(
					string.Format(
					  "The objects to compare must be of type 'BStory'! (obj2 is {0})",
					  obj2.GetType().AssemblyQualifiedName));

			// The near-equality test runs before the strict less-than, so tiny floating-point
			// differences between levels still give 0 rather than -1 or 1.
			if (Util.NearEqual(bStoryX.Level, bStoryY.Level))
				return 0;
			else if (bStoryX.Level < bStoryY.Level)
				return -1;
			
			return 1;
		}
	}
}
