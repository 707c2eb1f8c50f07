namespace Torvolio.CyCore
{
	/// <summary>
	/// Marks objects that stay linked to the foil they were placed on (they follow it when the
	/// foil moves to another level or story).
	/// </summary>
	public interface ILinkableFoilObject
	{
	}
}
