/*
 * Looks up strings, images and Guids by name from three embedded resource sets in this assembly.
 */
using System;
using System.Drawing;
using System.Resources;

namespace Torvolio.PlugIns.AshWeb
{
	public sealed class ResourceHelper
	{
		private static readonly ResourceManager StringManager = new ResourceManager(
			"Torvolio.PlugIns.AshWeb.Resources.Strings", typeof (ResourceHelper).Assembly);

		private static readonly ResourceManager ImageManager = new ResourceManager(
			"Torvolio.PlugIns.AshWeb.Resources.Images", typeof (ResourceHelper).Assembly);

		private static readonly ResourceManager GuidsManager = new ResourceManager(
			"Torvolio.PlugIns.AshWeb.Resources.Guids", typeof (ResourceHelper).Assembly);

		public static Bitmap LoadBitmap(string name)
		{
			// The loaded image is disposed, and a separate Bitmap copy is returned to the caller.
			using (Image image = (Image)ImageManager.GetObject(name))
			{
				return new Bitmap(image);
			}
		}

		public static string GetString(string name)
		{
			return StringManager.GetString(name);
		}

		public static Guid GetGuid(string guidName)
		{
			// Guid(string) throws if the stored text is not in a Guid format, or if the name is
			// missing and GetString returns null.
			return new Guid(GuidsManager.GetString(guidName));
		}
	}
}
