using System;
using System.Text;
using System.Resources;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.Plugins.Terrain
{
	#region Class Definitions

	/// <summary>
	/// Static access to the plug-in's string, image and GUID resources embedded in this assembly.
	/// </summary>
	public sealed class ResourceHelper
	{
		#region Members

		// Reference the ResourceManagers
		static ResourceManager	resManagerStrings;
		static ResourceManager	resManagerImages;
		static ResourceManager	resManagerGuids;

		#endregion
		
		static ResourceHelper()
		{
			// Initialize the ResourceManagers

			resManagerStrings = new ResourceManager ("Torvolio.PlugIns.Terrain.Resources.Strings", typeof (ResourceHelper).Assembly);
			resManagerImages = new ResourceManager ("Torvolio.PlugIns.Terrain.Resources.Images", typeof (ResourceHelper).Assembly);
			resManagerGuids	= new ResourceManager ("Torvolio.PlugIns.Terrain.Resources.Guids", typeof (ResourceHelper).Assembly);
		}

		#region Procedures

		public static Bitmap LoadBitmap(string name)
		{
			Bitmap bmpLoaded;

			// The loaded image is copied into a new Bitmap, so the caller owns an independent
			// object.
			using (Image image = (Image) resManagerImages.GetObject (name))
			{
				bmpLoaded = new Bitmap (image);
			}
			return bmpLoaded;
		}

		public static string GetString(string name)
		{
			return resManagerStrings.GetString (name);
		}

		/// <summary>
		/// Sets the text of the control and of its child controls from the string resources
		/// ("<control name>.Text"); a control without an entry keeps its text.
		/// </summary>
		public static void ApplyResources(Control control)
		{
			string text = resManagerStrings.GetString (control.Name + ".Text");
			if (text != null)
			{
				control.Text = text;
			}
			foreach (Control child in control.Controls)
			{
				ApplyResources (child);
			}
		}

		public static Guid GetGuid(string guidName)
		{
			// The resource string must be in a format Guid can parse; if it is missing or
			// malformed, the Guid constructor throws.
			return new Guid (resManagerGuids.GetString (guidName));
		}

		#endregion
	}

	#endregion
}
