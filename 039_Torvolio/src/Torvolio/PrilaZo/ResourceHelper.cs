using System;
using System.Drawing;
using System.Reflection;
using System.Resources;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Globalization;
namespace Torvolio.PrilaZo {
	/// <summary>
	/// Implements local resources.
	/// </summary>
	public class ResourceHelper : Singleton<ResourceHelper>, Globalization.IResourceReader {
		#region Private Members
		/// <summary>
		/// The internal resource manager.
		/// </summary>
		private readonly ResourceManager manager;
		#endregion Private Members

		#region Construction, Destruction
		/// <summary>
		/// Initializes a new instance of the <see cref="ResourceHelper"/> class.
		/// </summary>
		protected ResourceHelper() {
			// The base name must match the embedded resource name in this assembly. Lookups use
			// the current UI culture and fall back to neutral resources.
			this.manager = new ResourceManager("Torvolio.PrilaZo.Resources.Strings", typeof(ResourceHelper).Assembly);
		}
		#endregion Construction, Destruction

		#region IResourceReader Members
		/// <summary>
		/// Returns the string with the passed <paramref name="name"/>.
		/// </summary>
		/// <param name="name">The name of the string to be load.</param>
		/// <returns>Returns the loaded string.</returns>
		public string ReadString(string name) {
			// Returns null when the name is not present in the resources.
			return this.manager.GetString(name);
		}

		/// <summary>
		/// Returns the GUID with the passed <paramref name="name"/>.
		/// </summary>
		/// <param name="name">The name of the GUID to be loaded.</param>
		/// <returns>Returns the loaded string.</returns>
		public Guid ReadGuid(string name) {
			return System.Guid.Empty;
		}

		/// <summary>
		/// Returns the bitmap with the passed <paramref name="name"/>.
		/// </summary>
		/// <param name="name">The name of the bitmap to be loaded.</param>
		/// <returns>Returns the loaded bitmap.</returns>
		public Bitmap ReadBitmap(string name) {
			return null;
		}
		#endregion IResourceReader Members

		/// <summary>
		/// Returns the string with the passed <paramref name="name"/>.
		/// </summary>
		/// <param name="name">The name of the string to be load.</param>
		/// <returns>Returns the loaded string.</returns>
		public static string GetString(string name) {
			// Static shortcut through the singleton instance, so callers need no reference to the
			// helper.
			return Singleton<ResourceHelper>.Instance.ReadString(name);
		}
	}
}
