namespace Torvolio.CyCore.Grids
{
	/// <summary>
	/// The direction of a row or column of a grid.
	/// </summary>
	public enum GridOrientation
	{
		None,
		Horizontal,
		Vertical,
		Row,
		Column
	}
}
