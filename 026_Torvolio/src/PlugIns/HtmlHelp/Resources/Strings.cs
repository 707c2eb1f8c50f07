using System.Resources;

namespace Torvolio.PlugIns.HtmlHelp.Resources
{
	/// <summary>
	/// Typed access to the texts of the help plug-in (its name and description, the help tab, the name of
	/// its configuration file) in its strings resource.
	/// </summary>
	internal static class Strings
	{
		private static readonly ResourceManager resources =
			new ResourceManager("Torvolio.PlugIns.HtmlHelp.Resources.Strings", typeof(Strings).Assembly);

		internal static string strPlugInName { get { return resources.GetString("strPlugInName"); } }
		internal static string strPlugInDescription { get { return resources.GetString("strPlugInDescription"); } }
		internal static string strPlugInAuthor { get { return resources.GetString("strPlugInAuthor"); } }
		internal static string strHtmlHelpFilename { get { return resources.GetString("strHtmlHelpFilename"); } }
		internal static string strHelp { get { return resources.GetString("strHelp"); } }
		internal static string strMinimizeInfo { get { return resources.GetString("strMinimizeInfo"); } }
	}
}
