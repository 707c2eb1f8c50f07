namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// Where a 3D measure of a path object was clicked, i.e. which length is edited.
	/// </summary>
	public enum MeasurePosition
	{
		/// <summary>the length from the start</summary>
		Start,
		/// <summary>the length from the end back to the start</summary>
		EndToStart,
		/// <summary>the length inside the path</summary>
		Inside,
		/// <summary>the length of one segment</summary>
		OnSegment,
		/// <summary>the length of one segment, entered</summary>
		EnterSingleSegment
	}
}
