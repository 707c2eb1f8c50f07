/*
 * Gives shared access to the plug-in's embedded string, image and Guid resources, looked up by
 * name through three ResourceManagers that the static constructor creates once.
 */
using System;

using System.Drawing;
using System.Resources;
using System.Reflection;
using Torvolio.CyCore;

namespace Torvolio.PlugIns.Quantities
{
	public sealed class ResourceHelper
	{
		private static ResourceManager s_StringManager;

		private static ResourceManager s_ImageManager;

		private static ResourceManager s_GuidManager;

		static ResourceHelper()
		{
			ResourceHelper.s_StringManager = new ResourceManager("Torvolio.PlugIns.Quantities.Resources.Strings", typeof(ResourceHelper).Assembly);
			ResourceHelper.s_ImageManager = new ResourceManager("Torvolio.PlugIns.Quantities.Resources.Images", typeof(ResourceHelper).Assembly);
			ResourceHelper.s_GuidManager = new ResourceManager("Torvolio.PlugIns.Quantities.Resources.Guids", typeof(ResourceHelper).Assembly);
		}

		/// <summary>
		/// Copies the resource image into a new Bitmap and disposes the resource image, so the
		/// caller owns the returned bitmap.
		/// </summary>
		public static Bitmap LoadBitmap(string name)
		{
			Image source = (Image)ResourceHelper.s_ImageManager.GetObject(name);
			using (source)
			{
				return new Bitmap(source);
			}
		}

		public static string GetString(string name)
		{
			return ResourceHelper.s_StringManager.GetString(name);
		}

		/// <summary>
		/// The named string must have a Guid format; otherwise the Guid constructor throws.
		/// </summary>
		public static Guid GetGuid(string guidName)
		{
			return new Guid(ResourceHelper.s_GuidManager.GetString(guidName));
		}
	}
}
