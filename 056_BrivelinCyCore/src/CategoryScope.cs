namespace Torvolio.CyCore
{
	/// <summary>
	/// The IDs of the file categories (<see cref="Torvolio.PrilaZo.IO.IOManager.IOCategories"/>)
	/// of mesh objects that a plug-in places with a tool of its own
	/// (<see cref="Tools.ToolPlaceObject.SpecializedToolTypes"/>), by the object type in their info chunk.
	/// </summary>
	public enum CategoryScope
	{
		/// <summary>column objects</summary>
		Column,
		/// <summary>wall objects</summary>
		Wall,
		/// <summary>plane objects</summary>
		Plane
	}
}
