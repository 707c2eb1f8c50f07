using System;
using System.Resources;
using System.Reflection;
using System.Drawing;
using Torvolio.PrilaZo.Globalization;
using IResourceReader = Torvolio.PrilaZo.Globalization.IResourceReader;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// Provides access to the string and image resources of this assembly.
	/// </summary>
	public sealed class ResourceHelper : IResourceReader
	{
		#region Private fields

		private readonly ResourceManager stringResource;
		private readonly ResourceManager imageResource;

		#endregion

		#region Construction

		/// <summary>
		/// A single shared instance backs the static accessors, so both resource managers are
		/// created once.
		/// </summary>
		public static readonly ResourceHelper Instance = new ResourceHelper();
		private ResourceHelper()
		{
			stringResource	= new ResourceManager("Torvolio.CyAEC.Resources.Strings", typeof(ResourceHelper).Assembly);
			imageResource	= new ResourceManager("Torvolio.CyAEC.Resources.Images", typeof(ResourceHelper).Assembly);
		}

		#endregion

		#region IResourceReader Members

		/// <summary>
		/// Reads a string resource.
		/// </summary>
		/// <param name="name">The string key.</param>
		/// <returns>If succeed the read string resource, otherwise <i>null</i>.</returns>
		public string ReadString(string name)
		{						
			// Returns null for an unknown key, and the lookup follows the current UI culture.
			return stringResource.GetString(name);
		}

		/// <summary>
		/// Reads a guid resource.
		/// </summary>
		/// <param name="name">The guid key.</param>
		/// <returns>Always <see cref="Guid.Empty"/>.</returns>
		public Guid ReadGuid(string name)
		{
			return Guid.Empty;
		}

		/// <summary>
		/// Reads a bitmap resource.
		/// </summary>
		/// <param name="name">The bitmap key.</param>
		/// <returns>A copy of the read bitmap resource.</returns>
		public Bitmap ReadBitmap(string name)
		{
			// A new Bitmap copy is returned so callers may dispose it; the resource manager's
			// image for this call is disposed here.
			using (Image image = (Image)imageResource.GetObject(name))
			{
				return new Bitmap(image);
			}
		}

		#endregion

		#region Public static methods

		/// <summary>
		/// Reads the specified string resource from the current instance.
		/// </summary>
		/// <param name="name">Name of the desired string resource.</param>
		/// <returns>The desired string resource.</returns>
		public static string GetString(string name) 
		{		
			return Instance.ReadString(name);
		}

		/// <summary>
		/// Reads the specified bitmap resource from the current instance.
		/// </summary>
		/// <param name="name">Name of the desired bitmap resource.</param>
		/// <returns>The desired bitmap resource.</returns>
		public static Bitmap LoadBitmap(string name) 
		{		
			return Instance.ReadBitmap(name);
		}

		#endregion
	}
}
