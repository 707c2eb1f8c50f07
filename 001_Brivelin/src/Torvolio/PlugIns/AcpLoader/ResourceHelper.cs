using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.AcpLoader
{
	/// <summary>
	/// Resource string loader and image loader.
	/// </summary>
	public sealed class ResourceHelper
	{
		#region	constructor

		/// <summary>
		/// Initializes the static resource managers.
		/// </summary>
		static ResourceHelper()
		{
			// The base names must match the embedded resource names. One manager serves strings
			// and one serves images.
			resourceManager = new ResourceManager("Torvolio.PlugIns.AcpLoader.Resources.Strings", typeof(ResourceHelper).Assembly);
			resourceManager2 = new ResourceManager("Torvolio.PlugIns.AcpLoader.Resources.Images", typeof(ResourceHelper).Assembly);
		}

		#endregion

		#region Public methods

		/// <summary>
		/// Returns the resource string value associated with the given name.
		/// </summary>
		/// <param name="name">The key name of the resource.</param>
		/// <returns>The string value of the resource.</returns>
		public static string GetString(string name)
		{
			// Returns null for an unknown name instead of throwing.
			return resourceManager.GetString(name);
		}

		/// <summary>
		/// Returns the resource bitmap associated with the given name.
		/// </summary>
		/// <param name="name">The key name of the resource.</param>
		/// <returns>The system bitmap of the resource.</returns>
		public static Bitmap LoadBitmap(string name)
		{
			// The cast throws if the resource exists but is not an Image.
			Image img = (Image)resourceManager2.GetObject(name);
			if (img == null)
			{
				Logging.Log(null, "ResourceHelper.LoadBitmap", string.Format("Image '{0}' not found.", name), LoggingType.Warning);
				// Callers must handle null for a missing image.
				return null;
			}

			// Returns a separate Bitmap that the caller owns and may dispose without touching the
			// resource manager's object.
			using (img)
			{
				return new Bitmap(img);
			}
		}

		#endregion

		#region Private static fields

		private static readonly ResourceManager resourceManager;
		private static readonly ResourceManager resourceManager2;

		#endregion
	}
}
