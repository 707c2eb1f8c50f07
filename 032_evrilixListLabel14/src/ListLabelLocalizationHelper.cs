using System;
using System.Collections.Generic;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Base of the dictionary helpers that map identifiers (tables, fields, relations, sort
	/// orders) to the display names the designer shows. An identifier without an entry has no
	/// display name of its own.
	/// </summary>
	public abstract class ListLabelLocalizationHelper
	{
		protected ListLabel parent;
		protected Dictionary<string, string> localizedIdentifiers = new Dictionary<string, string>();

		public ListLabelLocalizationHelper(ListLabel myParent)
		{
			parent = myParent;
		}

		public abstract void Clear();

		public abstract void Add(string itemName, string itemDisplayName);

		/// <summary>
		/// True while no display name is held.
		/// </summary>
		public bool Empty()
		{
			return localizedIdentifiers.Count == 0;
		}

		/// <summary>
		/// The display name of the item, or an empty string when it has none.
		/// </summary>
		public string GetItemDisplayName(string itemName)
		{
			return GetItemDisplayName(itemName, false);
		}

		/// <summary>
		/// The display name of the item; without one, the item name itself when
		/// returnItemNameIfMissing is set, else an empty string.
		/// </summary>
		public string GetItemDisplayName(string itemName, bool returnItemNameIfMissing)
		{
			string displayName;
			if (itemName != null && localizedIdentifiers.TryGetValue(itemName, out displayName))
				return displayName;
			return returnItemNameIfMissing ? itemName : string.Empty;
		}
	}
}
