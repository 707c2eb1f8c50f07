using System.Drawing;
using System.Resources;

using Brivelin.PrilaZo.Globalization;

namespace Brivelin.CySolid
{
	/// <summary>
	/// Class dedicated to the resources management.
	/// </summary>
	public sealed class ResourceHelper : IResourceReader
	{
		#region Fields

		/// <summary>
		///  The resource manager object.
		/// </summary>
		private readonly ResourceManager manager;
		/// <summary>
		/// The instance of the current class.
		/// </summary>
		public static readonly ResourceHelper Instance = new ResourceHelper();

		#endregion
		#region Constructors and Destructor

		/// <summary>
		/// Constructor.
		/// </summary>
		private ResourceHelper()
		{
			// The base name must match the embedded resource's namespace-qualified name in this
			// assembly; a mismatch surfaces only at lookup time as
			// MissingManifestResourceException.
			this.manager = new ResourceManager("Brivelin.CySolid.Resources.Strings", typeof(ResourceHelper).Assembly);
		}

		#endregion
		#region Functions

		/// <summary>
		/// Interface function to read resources.
		/// </summary>
		/// <param name="name">The name of the resource to read.</param>
		/// <returns>A string containing the value of the resource.</returns>
		public string ReadString(string name)
		{
			// Uses the current UI culture with fallback to the neutral resources; returns null
			// when the name is absent, so callers must handle null.
			return manager.GetString(name);
		}
		/// <summary>
		/// Interface function to read resources. Not used.
		/// </summary>
		/// <param name="name">The name of the resource to read.</param>
		/// <returns>A Guid containing the value of the resource.</returns>
		public System.Guid ReadGuid(string name)
		{
			return System.Guid.Empty;
		}
		/// <summary>
		/// Interface function to read resources. Not used.
		/// </summary>
		/// <param name="name">The name of the resource to read.</param>
		/// <returns>A Bitmap containing the value of the resource.</returns>
		public Bitmap ReadBitmap(string name)
		{
			return null;
		}
		/// <summary>
		/// Static function to read a string. It uses the singleton pattern.
		/// </summary>
		/// <param name="name">The name of the resource to read.</param>
		/// <returns>a string representing the value of the resource.</returns>
		public static string GetString(string name)
		{
			// Every caller shares the single manager created with Instance, so the resource set is
			// loaded once per culture.
			return Instance.ReadString(name);
		}

		#endregion
	}
}
