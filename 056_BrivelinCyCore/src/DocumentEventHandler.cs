namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the event that a document was created, loaded, written, closed or activated.
	/// </summary>
	public delegate void DocumentEventHandler(DocumentEventArgs eventArgs);
}
