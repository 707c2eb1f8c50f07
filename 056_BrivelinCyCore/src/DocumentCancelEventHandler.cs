namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the event that a document is about to be loaded, written or closed.
	/// </summary>
	public delegate void DocumentCancelEventHandler(DocumentCancelEventArgs eventArgs);
}
