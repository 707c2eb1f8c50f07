namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the event that a view was created, activated, closed or changed its visibility.
	/// </summary>
	public delegate void ViewEventHandler(ViewEventArgs eventArgs);
}
