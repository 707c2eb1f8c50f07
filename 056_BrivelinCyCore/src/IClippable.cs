namespace Torvolio.CyCore
{
	/// <summary>
	/// Marks objects whose body is clipped by the bodies of other objects (e.g. walls by ceilings).
	/// </summary>
	public interface IClippable
	{
	}
}
