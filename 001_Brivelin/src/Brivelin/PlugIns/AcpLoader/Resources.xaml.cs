/*
 * Loads strings and images from two resource tables embedded in the assembly that declares
 * ResourceHelper; both managers are created once, in the static constructor. LoadBitmap copies the
 * fetched image into a new Bitmap and disposes the fetched one. A missing image is logged as a
 * warning and returns null.
 */
using System.Reflection;
using System.Resources;

using Brivelin.PrilaZo;

namespace Brivelin.PlugIns.AcpLoader
{
	public sealed class ResourceHelper
	{
		#region Construction

		static ResourceHelper()
		{
			m_rmStrings = new ResourceManager("Brivelin.PlugIns.AcpLoader.Resources.Strings", MethodBase.GetCurrentMethod().DeclaringType.Assembly);
			m_rmImages = new ResourceManager("Brivelin.PlugIns.AcpLoader.Resources.Images", MethodBase.GetCurrentMethod().DeclaringType.Assembly);
		}

		#endregion

		#region GetString

		/// <summary>
		/// Returns null when no resource has this name.
		/// </summary>
		public static string GetString(string name)
		{
			return m_rmStrings.GetString(name);
		}

		#endregion

		#region LoadBitmap

		public static System.Drawing.Bitmap LoadBitmap(string name)
		{
			System.Drawing.Image image = (System.Drawing.Image)m_rmImages.GetObject(name);
			if (image == null)
			{
				Logging.Log(null, "ResourceHelper.LoadBitmap", string.Format("Image '{0}' not found.", name), LoggingType.Warning);
				return null;
			}
			using (image)
			{
				return new System.Drawing.Bitmap(image);
			}
		}

		#endregion

		private static readonly ResourceManager m_rmStrings;
		private static readonly ResourceManager m_rmImages;
	}
}
