namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// Which objects a child text (a position text) is made for.
	/// </summary>
	public enum TextScope
	{
		/// <summary>any element that gives a position text</summary>
		AnyElement
	}
}
