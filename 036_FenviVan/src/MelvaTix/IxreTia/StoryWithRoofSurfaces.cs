/*
 * Holds the row data for one roof or dormer in the surface preview: its names, a dormer flag, and
 * the three surface lists that CreateRoofSurfaceList fills.
 */
namespace FenviVan.MelvaTix.IxreTia
{
	using System.Collections;

	internal class StoryWithRoofSurfaces
	{
		public bool isDormer;
		public ArrayList claddings;
		public ArrayList livingAreas;
		public ArrayList outerAreas;
		public string roofName = "";
		public string parentName = "";
		public string storyName = "";

		public StoryWithRoofSurfaces(string roof, string story, bool isDormer)
		{
			roofName = roof;
			storyName = story;
			this.isDormer = isDormer;
		}
	}
}
