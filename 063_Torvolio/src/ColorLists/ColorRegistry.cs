/*
 * Keeps three process-wide color lists, built once on first use. The custom colors are read from
 * the UserColors configuration category, and the named and system colors are found by reflection
 * on Color and SystemColors. Callers get copies as object arrays, with named colors optionally
 * sorted. UpdateCustomColor writes one custom slot back to both the cache and the configuration.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using Torvolio.PrilaZo.Configuration;

namespace ColorLists
{
	internal class ColorRegistry
	{
		private static ArrayList customColors = null;

		private static ArrayList namedColors = null;

		private static ArrayList systemColors = null;

		/// <summary>
		/// Number of custom slots. Loading and the range check in UpdateCustomColor both use it, so
		/// 32 slots means indexes 0 to 31.
		/// </summary>
		public static int defaultNumberOfUserColors = 32;

		private ColorRegistry()
		{
		}

		/// <summary>
		/// Runs once, before the first member is used, so later configuration changes are not read
		/// back.
		/// </summary>
		static ColorRegistry()
		{
			ColorRegistry.customColors = LoadCustomColors();
			ColorRegistry.namedColors = GetColorProperties(typeof(Color));
			ColorRegistry.systemColors = GetColorProperties(typeof(SystemColors));
		}

		public static Object[] GetCustomColors()
		{
			return (Object[])ColorRegistry.customColors.ToArray(typeof(Object));
		}

		public static Object[] GetSystemColors()
		{
			return (Object[])ColorRegistry.systemColors.ToArray(typeof(Object));
		}

		public static Object[] GetSortedNamedColors(Torvolio.CyGUI.Controls.ColorSelection.ColorsSortOrder sortOrder)
		{
			// Sorting a copy keeps the cached list in reflection order, which None returns.
			ArrayList arrayList = new ArrayList((ICollection)ColorRegistry.namedColors);
			switch (sortOrder)
			{
			case Torvolio.CyGUI.Controls.ColorSelection.ColorsSortOrder.Alphabetical:
				arrayList.Sort((IComparer)new ColorNameComparer());
				break;
			case Torvolio.CyGUI.Controls.ColorSelection.ColorsSortOrder.HSB:
				arrayList.Sort((IComparer)new ColorHsbComparer());
				break;
			case Torvolio.CyGUI.Controls.ColorSelection.ColorsSortOrder.None:
				break;
			}
			return (Object[])arrayList.ToArray(typeof(Object));
		}

		public static void UpdateCustomColor(int index, Color newColor)
		{
			if (index < 0 || index >= ColorRegistry.defaultNumberOfUserColors)
				return;
			// The cache changes before configuration is looked up, so it keeps the new color even
			// if the option is missing. Slot 3 maps to option Entry#3.
			ColorRegistry.customColors[index] = (object)newColor;
			CyConfigCategory category = Torvolio.PrilaZo.GlobalConfig.Categories["UserColors", true];
			if (category == null)
				return;
			CyConfigOption cyConfigOption = category.Options[string.Format("Entry#{0}", (object)index), true];
			if (cyConfigOption == null)
				return;
			cyConfigOption.Value = (object)newColor;
			Torvolio.PrilaZo.GlobalConfig.UserConfig.PersistChanges();
		}

		private static ArrayList GetColorProperties(Type c)
		{
			Type type = typeof(Color);
			PropertyInfo[] properties = c.GetProperties(BindingFlags.Static | BindingFlags.Public);
			ArrayList arrayList = new ArrayList();
			foreach (PropertyInfo propertyInfo in properties)
			{
				if (propertyInfo.PropertyType.Equals(type))
				{
					// For static properties, the target argument is ignored.
					Color color = (Color)propertyInfo.GetValue((object)c, (object[])null);
					arrayList.Add((object)color);
				}
			}
			return arrayList;
		}

		private static ArrayList LoadCustomColors()
		{
			ArrayList arrayList = new ArrayList();
			for (int index = 0; index < ColorRegistry.defaultNumberOfUserColors; ++index)
			{
				CyConfigOption cyConfigOption = (CyConfigOption)null;
				CyConfigCategory cyConfigCategory = Torvolio.PrilaZo.GlobalConfig.Categories["UserColors"];
				if (cyConfigCategory != null)
					cyConfigOption = cyConfigCategory.Options[string.Format("Entry#{0}", (object)index)];
				// A missing option or value falls back to White, so the list gets one entry per
				// slot.
				if (cyConfigOption != null && cyConfigOption.Value != null)
					arrayList.Add((object)cyConfigOption.Value);
				else
					arrayList.Add((object)Color.White);
			}
			return arrayList;
		}
	}
}
