namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the document event that a transform command is offered; true when the handler took it over.
	/// </summary>
	public delegate bool TransformEventHandler(Document sender, TransformEventArgs eventArgs);
}
