namespace Torvolio.CyCore.Grids
{
	/// <summary>
	/// Where a grid (or its elements) is aligned in its area; the order is that of the options
	/// of the grid dialog, which stores the value as int.
	/// </summary>
	public enum GridAlignment
	{
		Left,
		Center,
		Right,
		Top,
		Bottom
	}
}
