/*
 * Looks up localized strings, images and GUID text from three resource sets embedded in this
 * plug-in's assembly, each through its own manager created once and shared by all the static
 * lookup methods.
 */
using System;
using System.Reflection;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace Torvolio.PlugIns.SurfaceEditor 
{
	public sealed class ResourceHelper
	{
		private static ResourceManager resManString;
		private static ResourceManager resManImg;
		private static ResourceManager resManGuid;
		/// <summary>
		/// The static constructor runs before first use, so every lookup method can rely on its
		/// manager being set.
		/// </summary>
		static ResourceHelper()
		{
			resManString = new ResourceManager("Torvolio.PlugIns.SurfaceEditor.Resources.Strings", typeof(ResourceHelper).Assembly); 
			resManImg = new ResourceManager("Torvolio.PlugIns.SurfaceEditor.Resources.Images", typeof(ResourceHelper).Assembly);
			resManGuid = new ResourceManager("Torvolio.PlugIns.SurfaceEditor.Resources.Guids", typeof(ResourceHelper).Assembly);
		}
		
		public ResourceHelper()
		{
		}
		
 
		public static Bitmap LoadBitmap(string name)
		{				
			using (System.Drawing.Image image = (System.Drawing.Image)resManImg.GetObject(name))
			{
				// The new Bitmap is a separate copy, so the loaded image can be disposed when the
				// using block ends.
				return new Bitmap(image);
			}
		}		
		 
		public static string GetString(string name)
		{
			return resManString.GetString(name);
		}

		public static System.Guid GetGuid(string guidName)
		{
			string s = resManGuid.GetString(guidName );
			// Parsing throws if the stored text is missing or not in a GUID format.
			System.Guid g = new Guid(s);
			return g;
		}
	}
}
