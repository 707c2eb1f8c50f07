using System;

namespace evrilix.ListLabel14
{
	public class ListLabelFieldLocalizationHelper : ListLabelLocalizationHelper
	{
		protected ListLabelTableLocalizationHelper tableLocalizationHelper;

		/// <summary>
		/// The table helper is kept so relation paths can localize their table parts with table
		/// names and their field parts with field names.
		/// </summary>
		public ListLabelFieldLocalizationHelper(ListLabel myParent, ListLabelTableLocalizationHelper myTableLocalizationHelper)
			: base(myParent)
		{
			tableLocalizationHelper = myTableLocalizationHelper;
		}
		#region Implementation
		#region Public

		public override void Clear()
		{
			localizedIdentifiers.Clear();
			// Passing null for option 21 is what this class uses to drop all display names already
			// handed to the print engine, so the local dictionary and the engine stay in step.
			parent.Core.LlSetOptionString(21, (string)null);
		}
		/// <summary>
		/// A duplicate itemName makes the dictionary Add throw before anything reaches the engine,
		/// so the engine never gets a pair the dictionary lacks.
		/// </summary>
		public override void Add(string itemName, string itemDisplayName)
		{
			localizedIdentifiers.Add(itemName, itemDisplayName);

			// add new data
			parent.Core.LlSetOptionString(21, itemDisplayName + "=" + itemName);

		}
		#endregion
		#region Internal
		internal string GetPairedItemDisplayString(string pairedItem)
		{
			// Expects exactly "table.field"; only the first two parts are used, and input without
			// a dot throws IndexOutOfRangeException, which AddComplex swallows.
			string[] arr = pairedItem.Split(('.'));
			return tableLocalizationHelper.GetItemDisplayName(arr[0], true) + "." + GetItemDisplayName(arr[1], true);
		}

		/// <summary>
		/// Builds a display string for a relation path by localizing each table and field part and
		/// recursing on what follows the ':' separator.
		/// </summary>
		internal string GetComplexItemDisplayString(string complexItem)
		{
			// try for TABLE1.NAME@TABLE2.ADRESS:FIELD1.ZIP
			string displayString = "";
			string[] splitPoint = complexItem.Split(('.'));
			// GetUpperBound gives dot count, so "A.B" yields 1 and "A.B.C" yields 2.
			int dimension = splitPoint.GetUpperBound(0);

			// no separator at all - keep the item as a single identifier
			if (dimension == 0)
			{
				return GetItemDisplayName(complexItem, true);
			}

			int at = complexItem.IndexOf('@');
			int points = complexItem.IndexOf(':');

			if ((at != -1) || (points != -1))
			{
				// AT and Points
				if (at != -1)
				{
					// Splitting into at most two parts keeps any later '@' or ':' in the tail for
					// the recursive call.
					string[] arrAfterAt = complexItem.Split(new char[] { '@' }, 2);
					string[] arrAfterPoints = arrAfterAt[1].Split(new char[] { ':' }, 2);

					displayString = displayString + GetPairedItemDisplayString(arrAfterAt[0]) + "@";
					displayString = displayString + GetPairedItemDisplayString(arrAfterPoints[0]) + ":";
					displayString += GetComplexItemDisplayString(arrAfterPoints[1]);
				}
				// points but no at
				else if (points != -1)
				{
					string[] arrPoints = complexItem.Split(new char[] { ':' }, 2);
					displayString = displayString + tableLocalizationHelper.GetItemDisplayName(arrPoints[0], true) + ":";
					displayString += GetComplexItemDisplayString(arrPoints[1]);
				}

			}
			// either table1.field or table1.indexvariant
			else if (dimension == 1)
			{
				displayString = tableLocalizationHelper.GetItemDisplayName(splitPoint[0], true) + "." + GetItemDisplayName(splitPoint[1], true);
			}
			else
			{
				// With two or more dots only the first segment is a table; the rest, e.g. "B.C"
				// from "A.B.C", is looked up as one field name.
				displayString = tableLocalizationHelper.GetItemDisplayName(splitPoint[0], true) + "." + GetItemDisplayName(complexItem.Substring(complexItem.IndexOf('.', 0) + 1), true);
			}

			return displayString;
		}


		/// <summary>
		/// Registers a display name for a complex item with the engine, but only when it differs
		/// from the raw name, so unchanged items add nothing.
		/// </summary>
		internal void AddComplex(string itemName)
		{

			// chek if we really have something to localize
			if (Empty() && tableLocalizationHelper.Empty())
			{
				return;
			}

			// because the table localization takes an extra body, we would add this twice (and cause a crash, since items are double), so we had to ignore this
			if (parent.Core.IsPrinting)
			{
				return;
			}

			// try for exceptions because of missing parts
			try
			{
				// Any exception from malformed paths ends the call with nothing registered.
				string displayString = GetComplexItemDisplayString(itemName);

				// if a string was returned, add it as displaystring
				if (itemName != displayString)
				{
					parent.Core.LlSetOptionString(21, displayString + "=" + itemName);
				}
			}
			catch
			{
				// silently igore
			}
		}


		#endregion

		#endregion
	}
}
