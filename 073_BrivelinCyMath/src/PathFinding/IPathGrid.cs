namespace Torvolio.CyMath.PathFinding
{
	/// <summary>
	/// A two-dimensional grid of cells that a path is searched over.
	/// </summary>
	public interface IPathGrid
	{
		/// <summary>
		/// The highest cell index in the given dimension (0: x, 1: y).
		/// </summary>
		int GetUpperBound(int dimension);

		/// <summary>
		/// The value of a cell; 0 is a free cell.
		/// </summary>
		byte this[int index0, int index1] { get; }
	}
}
