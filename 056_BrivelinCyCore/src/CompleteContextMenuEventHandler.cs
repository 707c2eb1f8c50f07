namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the document event that the context menu of the selected objects is being built.
	/// </summary>
	public delegate void CompleteContextMenuEventHandler(Document sender, CompleteContextMenuEventArgs eventArgs);
}
