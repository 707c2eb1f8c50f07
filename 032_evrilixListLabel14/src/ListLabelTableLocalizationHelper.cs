/*
 * Stores table display names in the inherited localizedIdentifiers map; Clear and Add change only
 * that map and send nothing to the core.
 */
namespace evrilix.ListLabel14
{
	public class ListLabelTableLocalizationHelper : ListLabelLocalizationHelper
	{
		public ListLabelTableLocalizationHelper(ListLabel myParent)
			: base(myParent)
		{ }
		#region Implementation
		#region Public

		public override void Clear()
		{
			localizedIdentifiers.Clear();
		}
		/// <summary>
		/// The field helper looks up table parts of dotted, "@" and ":" names here.
		/// </summary>
		public override void Add(string itemName, string itemDisplayName)
		{
			localizedIdentifiers.Add(itemName, itemDisplayName);
		}
		#endregion
		#endregion
	}
}
