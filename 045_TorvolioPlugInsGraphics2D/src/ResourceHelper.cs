/*
 * Gives static access to this assembly's embedded string, image and GUID resource tables, each
 * read through its own ResourceManager created once.
 */
using System;
using System.Drawing;
using System.Resources;

namespace Torvolio.PlugIns.Graphics2D
{
	public sealed class ResourceHelper
	{
		private static ResourceManager stringMgr, imageMgr, guidMgr;

		static ResourceHelper()
		{
			stringMgr = new ResourceManager("Torvolio.PlugIns.Graphics2D.Resources.Strings", typeof(ResourceHelper).Assembly);
			imageMgr = new ResourceManager("Torvolio.PlugIns.Graphics2D.Resources.Images", typeof(ResourceHelper).Assembly);
			guidMgr = new ResourceManager("Torvolio.PlugIns.Graphics2D.Resources.Guids", typeof(ResourceHelper).Assembly);
		}

		public static Bitmap LoadBitmap(string name)
		{
			// The resource image is disposed after being copied, so the caller owns an independent
			// Bitmap.
			using (Image image = (Image)imageMgr.GetObject(name))
			{
				return new Bitmap(image);
			}
		}

		public static string GetString(string name)
		{
			return stringMgr.GetString(name);
		}

		public static Guid GetGuid(string guidName)
		{
			// The stored string must have a format Guid accepts, otherwise construction throws.
			return new Guid(guidMgr.GetString(guidName));
		}
	}
}
