using System.Drawing;
using System.Resources;
using System;
namespace Brivelin.PlugIns.ArConXmlImport
{
	public sealed class ResourceHelper 
	{
		static private ResourceManager resStrings;
		static private ResourceManager resImages;
		static private ResourceManager resGuids;
		
		/// <summary>
		/// All three managers read resources embedded in this assembly under the listed base names.
		/// </summary>
		static ResourceHelper() 
		{
			resStrings = new ResourceManager("Brivelin.PlugIns.ArConXmlImport.Resources.Strings",
				typeof(ResourceHelper).Assembly);
			resImages = new ResourceManager("Brivelin.PlugIns.ArConXmlImport.Resources.Images"
				, typeof(ResourceHelper).Assembly);
			resGuids = new ResourceManager("Brivelin.PlugIns.ArConXmlImport.Resources.Guids"
				, typeof(ResourceHelper).Assembly);
		}

		/// <summary>
		/// Load a bitmap from the assembly's image resources.
		/// </summary>
		/// <param name="name">The name of the bitmap to load</param>
		/// <returns>The specified Bitmap</returns>
		public static Bitmap LoadBitmap(string name) 
		{ 
			// The result is a new Bitmap copy of the stored image.
			using (Image image = (Image)resImages.GetObject(name))
			{
				return new Bitmap(image);
			}
		}
	
		/// <summary>
		/// Returns the specified string from the assembly's resource file with the specified key.  
		/// </summary>
		/// <param name="name">The key for the string to return</param>
		/// <returns>The specified string</returns>
		public static String GetString(string name) 
		{ 
			// An unknown key gives null, so callers such as Initialize can receive null text.
			return (String)resStrings.GetString(name); 
		}
	
		/// <summary>
		/// Returns a guid from the assembly's resource file with the specified key.  
		/// </summary>
		/// <param name="guidName">The key for the guid to return</param>
		/// <returns>The specified guid</returns>
		public static Guid GetGuid(string guidName) 
		{ 
			// An unknown key or a badly formed value makes the Guid constructor throw.
			return new Guid(resGuids.GetString(guidName)); 
		}
	}
}
