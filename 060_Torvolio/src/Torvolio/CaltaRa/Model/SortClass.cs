using System.Collections;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Orders stories by the height (z) of their current foil, highest first; BBuilding sorts its
	/// story list with it.
	/// </summary>
	internal class SortClass : IComparer
	{
		public int Compare(object x, object y)
		{
			BStory storyX = x as BStory;
			BStory storyY = y as BStory;
			double zX = storyX != null && storyX.CurrentFoil != null ? storyX.CurrentFoil.WorkingPlane.PlanePoint.z : double.MinValue;
			double zY = storyY != null && storyY.CurrentFoil != null ? storyY.CurrentFoil.WorkingPlane.PlanePoint.z : double.MinValue;
			return zY.CompareTo(zX);
		}
	}
}
