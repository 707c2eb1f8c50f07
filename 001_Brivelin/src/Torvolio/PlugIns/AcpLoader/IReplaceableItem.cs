/*
 * Describes an item that may be missing and that the user can replace.
 */
namespace Torvolio.PlugIns.AcpLoader
{
	#region IReplaceableItem

	public interface IReplaceableItem
	{
		string Text { get; }

		bool IsMissing { get; }

		bool ReplaceItem(object parent, int index);
	}

	#endregion
}
