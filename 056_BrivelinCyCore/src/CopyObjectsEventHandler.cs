namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the document event that objects are being copied or were copied.
	/// </summary>
	public delegate void CopyObjectsEventHandler(Document sender, CopyObjectsEventArgs eventArgs);
}
