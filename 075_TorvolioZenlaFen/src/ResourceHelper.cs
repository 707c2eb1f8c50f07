/*
 * Gives static access to the assembly's string and image resources through two ResourceManagers
 * that the static constructor creates once. LoadBitmap returns a copy of the stored image.
 */
using System.Data;
using System.Drawing;
using System.Resources;
using System.Reflection;

using Torvolio.PrilaZo;
using Torvolio.CyGUI;


namespace Torvolio.ZenlaFen
{
	public sealed class ResourceHelper
	{
		private static System.Resources.ResourceManager stringResManager;
		private static System.Resources.ResourceManager imageResManager;

		static ResourceHelper()
		{
			stringResManager = new ResourceManager(
				"Torvolio.ZenlaFen.Resources.Strings",
				typeof( ResourceHelper ).Assembly );
			imageResManager = new ResourceManager(
				"Torvolio.ZenlaFen.Resources.Images",
				typeof( ResourceHelper ).Assembly );
		}

		public static Bitmap LoadBitmap( string name )
		{
			// The resource image is disposed after copying; the caller owns the returned Bitmap.
			using (Image image = (Image)imageResManager.GetObject( name ))
			{
				return new Bitmap( image );
			}
		}

		public static string GetString( string name )
		{
			// ResourceManager returns null for a name it cannot find.
			return stringResManager.GetString( name );
		}
	}
}
