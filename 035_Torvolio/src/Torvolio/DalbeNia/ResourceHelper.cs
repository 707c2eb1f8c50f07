using System;
using System.Drawing;
using System.Reflection;
using System.Resources;
using Torvolio.DalbeNia.Resources;

namespace Torvolio.DalbeNia
{
	/// <summary>
	/// A class that wraps access to the underlyling Resources classes.
	/// </summary>
	public sealed class ResourceHelper
	{
		static readonly System.Resources.ResourceManager StringsResources;
		static readonly System.Resources.ResourceManager ImagesResources;
		static readonly System.Resources.ResourceManager GuidsResources;
		/// <summary>
		/// Loads the specified bitmap from the resources 
		/// of the current assembly.
		/// </summary>
		/// <param name="name">The name of the image as 
		/// it is defined in the resources.</param>
		/// <returns>The loaded bitmap.</returns>
		public static Bitmap LoadBitmap(string name)
		{
			// Returns a copy of the resource image. A name missing from the resources gives null
			// here, and the Bitmap constructor then fails.
			using (Image image = (Image)ImagesResources.GetObject(name))
			{
				return new Bitmap(image);
			}
		}

		/// <summary>
		/// Loads the specified string from the resources
		/// of the current assembly.
		/// </summary>
		/// <param name="name">The name of the string as 
		/// it is defined in the resources.</param>
		/// <returns>The retrieved string.</returns>
		public static string GetString(string name)
		{
			// Returns null when no string has this name.
			return StringsResources.GetString(name);
		}

		public static Guid GetGuid(string guidName)
		{
			// The stored string must be in a Guid format. A missing name passes null, and the Guid
			// constructor throws.
			return new Guid(GuidsResources.GetString(guidName));
		}

		/// <summary>
		/// Creates the three managers once, before first use. The base names must match the
		/// embedded resource names, or every lookup fails at runtime.
		/// </summary>
		static ResourceHelper()
		{
			StringsResources = new System.Resources.ResourceManager("Torvolio.DalbeNia.Resources.Strings", typeof(ResourceHelper).Assembly);
			ImagesResources = new System.Resources.ResourceManager("Torvolio.DalbeNia.Resources.Images", typeof(ResourceHelper).Assembly);
			GuidsResources = new System.Resources.ResourceManager("Torvolio.DalbeNia.Resources.Guids", typeof(ResourceHelper).Assembly);
		}

	}
}
