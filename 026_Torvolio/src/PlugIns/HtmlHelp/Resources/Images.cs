using System.Drawing;
using System.Resources;

namespace Torvolio.PlugIns.HtmlHelp.Resources
{
	/// <summary>
	/// Typed access to the images of the help plug-in in its images resource.
	/// </summary>
	internal static class Images
	{
		private static readonly ResourceManager resources =
			new ResourceManager("Torvolio.PlugIns.HtmlHelp.Resources.Images", typeof(Images).Assembly);

		internal static Bitmap imgHelp16 { get { return (Bitmap)resources.GetObject("imgHelp16"); } }
	}
}
