namespace Torvolio.CyCore
{
	/// <summary>
	/// Hands a view the view map it is to show instead of its own (a view map that takes over a view sets it).
	/// </summary>
	public delegate IViewMap ViewMapHookDelegate();
}
