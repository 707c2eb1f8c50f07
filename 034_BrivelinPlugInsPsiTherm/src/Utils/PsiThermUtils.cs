using System.IO;
using Torvolio.PrilaZo.Configuration;

namespace Brivelin.PlugIns.PsiTherm.Utils
{
	/// <summary>
	/// Helpers of the plug-in: reading and writing the default values of its properties in a
	/// configuration category, and cleaning file names.
	/// </summary>
	internal static class PsiThermUtils
	{
		/// <summary>
		/// Reads the option key into value; without such an option (or with a value of another
		/// type) value keeps what it holds.
		/// </summary>
		internal static void GetConfigValueDouble(CyConfigCategory category, string key, ref double value)
		{
			category.ReadEntry(key, ref value);
		}

		internal static void GetConfigValueInt(CyConfigCategory category, string key, ref int value)
		{
			category.ReadEntry(key, ref value);
		}

		internal static void GetConfigValueBool(CyConfigCategory category, string key, ref bool value)
		{
			category.ReadEntry(key, ref value);
		}

		internal static void GetConfigValueString(CyConfigCategory category, string key, ref string value)
		{
			category.ReadEntry(key, ref value);
		}

		/// <summary>
		/// Writes value as the option key, creating the option if needed.
		/// </summary>
		internal static void SetConfigValueDouble(CyConfigCategory category, string key, double value)
		{
			category.SetValue(key, value);
		}

		internal static void SetConfigValueInt(CyConfigCategory category, string key, int value)
		{
			category.SetValue(key, value);
		}

		internal static void SetConfigValueBool(CyConfigCategory category, string key, bool value)
		{
			category.SetValue(key, value);
		}

		internal static void SetConfigValueString(CyConfigCategory category, string key, string value)
		{
			category.SetValue(key, value);
		}

		/// <summary>
		/// The name without the characters a file name may not hold.
		/// </summary>
		internal static string RemoveInvalidPathCharacters(string name)
		{
			foreach (char c in Path.GetInvalidFileNameChars())
			{
				name = name.Replace(c.ToString(), "");
			}
			return name;
		}
	}
}
