/*
 * Loads strings, images and guids by name from three resource sets embedded in the plug-in
 * assembly; the managers are created once, in the static constructor.
 */
using System;
using System.Text;
using System.Resources;
using System.Reflection;
using System.Drawing;

namespace Torvolio.PlugIns.QuantitySurvey
{
	public sealed class ResourceHelper
	{
		#region Constants, Fields
		private static ResourceManager stringResources;
		private static ResourceManager imageResources;
		private static ResourceManager guidResources;
		#endregion

		#region Ctor
		static ResourceHelper()
		{
			stringResources = new ResourceManager( "Torvolio.PlugIns.QuantitySurvey.Resources.Strings", typeof(ResourceHelper).Assembly);
			imageResources = new ResourceManager("Torvolio.PlugIns.QuantitySurvey.Resources.Images", typeof(ResourceHelper).Assembly);
			guidResources = new ResourceManager("Torvolio.PlugIns.QuantitySurvey.Resources.Guids", typeof(ResourceHelper).Assembly);
		}
		#endregion

		#region Methods
		public static Bitmap LoadBitmap(string name)
		{
			// The resource image is disposed after copying, so the caller owns an independent
			// bitmap.
			using (Image image = (Image)imageResources.GetObject(name))
			{
				return new Bitmap(image);
			}
		}

		public static string GetString(string name)
		{
			return stringResources.GetString(name);
		}

		public static Guid GetGuid(string guidName)
		{
			// Guid parsing throws when the stored string is not a valid guid.
			return new Guid(guidResources.GetString(guidName));
		}
		#endregion
	}
}
