namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the event that another foil became the active foil.
	/// </summary>
	public delegate void FoilEventHandler(FoilEventArgs eventArgs);
}
