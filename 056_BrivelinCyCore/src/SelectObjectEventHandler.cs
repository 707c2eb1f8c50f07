namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the document event that an object of the document is being selected or deselected.
	/// </summary>
	public delegate void SelectObjectEventHandler(Document sender, SelectObjectEventArgs eventArgs);
}
