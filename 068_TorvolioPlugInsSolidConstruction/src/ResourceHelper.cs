using System;
using System.Resources;
using System.Drawing;
using Torvolio.PrilaZo.Globalization;

namespace Torvolio.PlugIns.SolidConstruction
{
	/// <summary>
	/// Resource Helper
	/// </summary>
	public sealed class ResourceHelper : Torvolio.PrilaZo.Globalization.IResourceReader
	{
		//**********************
		#region Static Data
		//**********************
		
		/// <summary>
		/// One static instance
		/// </summary>
		public static readonly ResourceHelper Instance = new ResourceHelper();

		//**********************
		#endregion
		//**********************


		//**********************
		#region Construction&&Destruction
		//**********************

		private readonly ResourceManager	m_stringResources;
		private readonly ResourceManager	m_guidResources;
		private readonly ResourceManager	m_bitmapResources;

		/// <summary>
		/// Construction
		/// </summary>
		private ResourceHelper()
		{
			// All three managers read from this assembly, so the resource files must stay embedded
			// here under the listed base names.
			Type type = typeof(ResourceHelper);
			// Lookups use the current UI culture, so string values may differ from one culture to
			// another.
			m_stringResources = new ResourceManager("Torvolio.PlugIns.SolidConstruction.Resources.Strings", type.Assembly);
			m_guidResources = new ResourceManager("Torvolio.PlugIns.SolidConstruction.Resources.Guids", type.Assembly);
			m_bitmapResources = new ResourceManager("Torvolio.PlugIns.SolidConstruction.Resources.Images", type.Assembly);
		}

		//**********************
		#endregion
		//**********************

		//**********************
		#region IResourceReader Members
		//**********************

		/// <summary>
		/// Read a string from the resources
		/// </summary>
		public string ReadString(string name)
		{
			return m_stringResources.GetString(name);
		}

		/// <summary>
		/// Read a guid from the resources
		/// </summary>
		public Guid ReadGuid(string name)
		{
			// A missing entry makes GetString return null and the Guid constructor throws; a
			// malformed string throws a FormatException.
			return new Guid(m_guidResources.GetString(name));
		}

		/// <summary>
		/// Read a bitmap from the resources
		/// </summary>
		public Bitmap ReadBitmap(string name)
		{
			// Copying into a new Bitmap gives each caller its own image; a missing entry makes the
			// cast yield null and the Bitmap constructor throw.
			using (Image image = (Image)m_bitmapResources.GetObject(name))
			{
				return new Bitmap(image);
			}
		}

		//**********************
		#endregion
		//**********************
		
		//**********************
		#region Convenience methods
		//**********************

		/// <summary>
		/// Convenience method to read a string from the resources
		/// </summary>
		public static string GetString(string name)
		{
			// All static helpers go through the single shared instance, so the resource managers
			// are created only once per process.
			return Instance.ReadString(name);
		}

		/// <summary>
		/// Convenience method to read a bitmap from the resources
		/// </summary>
		public static Bitmap GetBitmap(string name)
		{
			return Instance.ReadBitmap(name);
		}

		/// <summary>
		/// Convenience method to read a Guid from the resources
		/// </summary>
		public static Guid GetGuid(string name)
		{
			return Instance.ReadGuid(name);
		}

		//**********************
		#endregion
		//**********************
	}
}
