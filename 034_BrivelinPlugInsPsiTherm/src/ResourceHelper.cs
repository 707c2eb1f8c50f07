using System;
using System.Drawing;
using System.Resources;

namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// Static access to the plug-in's string and image resources embedded in this assembly
	/// (Resources/Strings.resx and Resources/Images.resx).
	/// </summary>
	public sealed class ResourceHelper
	{
		#region Keys

		/// <summary>Marker that the names of gap (air layer) materials contain.</summary>
		public const string csGAP_MATERIAL = "Gap";
		/// <summary>Key of the type name of a polygon mesh area, all upper case.</summary>
		public const string csSUPERELEMENT_POLY_ALL_UPPER = "strSuperElementPolyAllUpper";
		/// <summary>Key of the type name of a polygon mesh area, all lower case.</summary>
		public const string csSUPERELEMENT_POLY_ALL_SMALLER = "strSuperElementPolyAllSmaller";
		/// <summary>Key of the type name of a polygon mesh area, first letter upper case.</summary>
		public const string csSUPERELEMENT_POLY_FIRST_UPPER = "strSuperElementPolyFirstUpper";
		/// <summary>Key of the caption of an area's material in the tool tip.</summary>
		public const string csSPE_INFO_AREA_MATERIAL = "strSpeInfoAreaMaterial";
		/// <summary>Key of the caption of an area's thermal conductivity in the tool tip.</summary>
		public const string csSPE_LAMBDA = "strSpeLambda";
		/// <summary>Tool tip line of an area's material: caption and material name.</summary>
		public const string csSPE_INFO_AREA_TYPE_MATERIAL = "\n{0}: {1}";
		/// <summary>Tool tip line of an area's value: caption and value.</summary>
		public const string csSPE_INFO_AREA_TYPE = "\n{0}: {1}";
		/// <summary>Key of the tool tip title of a polygon mesh area.</summary>
		public const string strObjectSuperElementPoly = "strObjectSuperElementPoly";
		/// <summary>Message when properties are copied onto properties of another type.</summary>
		public const string strErrorOnlySameTypesCan = "Only properties of the same type can be copied.";

		#endregion

		// Resource managers of the plug-in's strings and images
		private static ResourceManager rm;
		private static ResourceManager rmImages;

		static ResourceHelper()
		{
			rm = new ResourceManager("Brivelin.PlugIns.PsiTherm.Resources.Strings", typeof(ResourceHelper).Assembly);
			rmImages = new ResourceManager("Brivelin.PlugIns.PsiTherm.Resources.Images", typeof(ResourceHelper).Assembly);
		}

		public ResourceHelper()
		{
		}

		/// <summary>
		/// The image of the given name, copied into a new bitmap.
		/// </summary>
		public static Bitmap LoadBitmap(string name)
		{
			using (Image image = (Image)rmImages.GetObject(name))
			{
				return new Bitmap(image);
			}
		}

		/// <summary>
		/// The image of the given name, scaled to size x size pixels.
		/// </summary>
		public static Bitmap LoadBitmap(string name, int size)
		{
			using (Image image = (Image)rmImages.GetObject(name))
			{
				return new Bitmap(image, size, size);
			}
		}

		/// <summary>
		/// The text under a hidden number: the number stands for itself as the key ("#" and the
		/// number, see <see cref="MyString"/>).
		/// </summary>
		public static string GetString(int id)
		{
			return GetString(MyString.d(id));
		}

		/// <summary>
		/// A missing key, or a failed lookup, returns the key itself, so an untranslated text shows
		/// its key instead of nothing.
		/// </summary>
		public static string GetString(string name)
		{
			try
			{
				string result = rm.GetString(name);
				if (result == null)
					return name;
				return result;
			}
			catch
			{
				return name;
			}
		}
	}
}
