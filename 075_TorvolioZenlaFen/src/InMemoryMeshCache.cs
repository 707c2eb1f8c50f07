namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// The main window's cache of meshes kept in memory; the window creates it with the window and
	/// calls nothing on it.
	/// </summary>
	internal sealed class InMemoryMeshCache
	{
	}
}
