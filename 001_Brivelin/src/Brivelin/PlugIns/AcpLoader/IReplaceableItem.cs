/*
 * Lets a list show an entry's text and missing state, and replace it.
 */
namespace Brivelin.PlugIns.AcpLoader
{
	public interface IReplaceableItem
	{
		string Text { get; }
		bool IsMissing { get; }
		bool ReplaceItem(object parent, int index);
	}
}
