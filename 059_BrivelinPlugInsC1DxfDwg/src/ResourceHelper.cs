using System;
using System.Reflection;
using System.Resources;
using System.Drawing;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace Brivelin.Plugins.C1DxfDwg
{
	/// <summary>
	/// Summary description for ResourceHelper
	/// </summary>
	public sealed class ResourceHelper
	{
		private static ResourceManager resourceManager = null;
		private static ResourceManager resourceGuidManager = null;

		static ResourceHelper()
		{
			// Two managers are loaded from this assembly: one for UI strings and one for GUID
			// strings.
			resourceManager = new ResourceManager ("C1DxfDwg.Resources.Strings", typeof(ResourceHelper).Assembly);
			resourceGuidManager = new ResourceManager ("C1DxfDwg.Resources.Guids", typeof(ResourceHelper).Assembly);
		}

		public ResourceHelper(){}

		/// <summary>
		/// loads a bitmap using the resource file of this assembly (full size)
		/// </summary>
		/// <param name="name">bitmap's name</param>
		/// <returns>the bitmap (or null)</returns>
		public static Bitmap LoadBitmap (string name)
		{
			// Bitmaps are read from embedded resources under the "Resources." prefix next to the
			// C1DxfDwg type.
			return new Bitmap (typeof(C1DxfDwg), "Resources." + name);
		}

		/// <summary>
		/// loads a bitmap using the resource file of this assembly and returns
		/// a bitmap of the specified size
		/// </summary>
		/// <param name="name">bitmap's name</param>
		/// <param name="size"></param>
		/// <returns>the bitmap (or null)</returns>
		public static Bitmap LoadBitmap (string name, int size)
		{
			// Resizes by drawing into a new bitmap; the source bitmap made here is disposed.
			using(Bitmap image = new Bitmap (typeof(C1DxfDwg), "Resources." + name))
			{
				return new Bitmap (image, size, size);
			}
		}

		/// <summary>
		/// loads a bitmap using the resource file of this assembly and returns
		/// a bitmap of the specified size
		/// </summary>
		/// <param name="name">bitmap's name</param>
		/// <param name="sizeX"></param>
		/// <param name="sizeY"></param>
		/// <returns>the bitmap (or null)</returns>
		public static Bitmap LoadBitmap (string name, int sizeX, int sizeY)
		{
			using(Bitmap image = new Bitmap (typeof(C1DxfDwg), "Resources." + name))
			{
				return new Bitmap (image, sizeX, sizeY);
			}
		}

		/// <summary>
		/// looks up a localized string similar to 'name'
		/// </summary>
		/// <param name="name">name of the string resource</param>
		/// <returns>the string (or 'name')</returns>
		public static string GetString (string name)
		{
			// A missing key or a lookup error returns the key itself, so callers never get null
			// and show the key text instead.
			try
			{
				//25686 - Changed to 'name' instead of 'null'
				string str = resourceManager.GetString (name);
				if(str != null)
					return str;
				else
					return name;
			}
			catch
			{
				return name;
			}
		}

		public static Guid GetGuid(string guidName)
		{
			// There is no fallback here, unlike GetString; a missing or malformed entry throws.
			return new Guid(resourceGuidManager.GetString(guidName));
		}
	}
}
