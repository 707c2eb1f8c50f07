namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// An object that keeps a parts list of what it is made of (e.g. a solar plant); its parts
	/// (e.g. the fields of a facade grid) ask it to build the list anew when they changed.
	/// </summary>
	public interface IPartsListProvider
	{
		/// <summary>
		/// The parts list properties among the object's properties (null when it holds none).
		/// </summary>
		PartsListProperties PartsListProps { get; }

		/// <summary>
		/// Builds the parts list from the object's present parts.
		/// </summary>
		void CreatePartsList();
	}
}
