namespace Torvolio.CyCore
{
	/// <summary>
	/// Marks objects whose placing cursor shows their solid body (not only their outline).
	/// </summary>
	public interface ISolidCursorProvider
	{
	}
}
