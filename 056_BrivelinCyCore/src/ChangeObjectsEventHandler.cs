namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the document event that objects of the document are being changed or were changed.
	/// </summary>
	public delegate void ChangeObjectsEventHandler(Document sender, ChangeObjectsEventArgs eventArgs);
}
