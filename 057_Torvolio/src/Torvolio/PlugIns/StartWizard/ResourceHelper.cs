using System;
using System.Drawing;
using System.Resources;

namespace Torvolio.PlugIns.StartWizard
{
	/// <summary>
	/// Static access to the plug-in's string, image and GUID resources.
	/// </summary>
	public sealed class ResourceHelper
	{
		private static readonly ResourceManager strings =
			new ResourceManager("Torvolio.PlugIns.StartWizard.Resources.Strings", typeof(ResourceHelper).Assembly);
		private static readonly ResourceManager images =
			new ResourceManager("Torvolio.PlugIns.StartWizard.Resources.Images", typeof(ResourceHelper).Assembly);
		private static readonly ResourceManager guids =
			new ResourceManager("Torvolio.PlugIns.StartWizard.Resources.Guids", typeof(ResourceHelper).Assembly);

		public static string GetString(string name)
		{
			return strings.GetString(name);
		}

		/// <summary>A new bitmap the caller owns; null when the resource holds no image of the name.</summary>
		public static Bitmap LoadBitmap(string name)
		{
			Image image = images.GetObject(name) as Image;
			using (image)
			{
				return image != null ? new Bitmap(image) : null;
			}
		}

		public static Guid GetGuid(string name)
		{
			return new Guid(guids.GetString(name));
		}
	}
}
