namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the event that a view is about to close.
	/// </summary>
	public delegate void ViewCancelEventHandler(ViewCancelEventArgs eventArgs);
}
