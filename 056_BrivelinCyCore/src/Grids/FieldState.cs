namespace Torvolio.CyCore.Grids
{
	/// <summary>
	/// The state of a field of a grid.
	/// </summary>
	public enum FieldState
	{
		/// <summary>the field is defined and shown</summary>
		StateDefined,
		/// <summary>an opening cuts the field</summary>
		StateOpeningConflict,
		/// <summary>the field was set back (recessed) by the user</summary>
		StateReleveated,
		/// <summary>the field is cut off by the grid's outline</summary>
		CutOff,
		/// <summary>the field was removed by the user</summary>
		Removed,
		/// <summary>the field's element is not there</summary>
		Absent,
		/// <summary>the field's element is there</summary>
		Present,
		/// <summary>the field is shown as a field node of its grid</summary>
		Normal,
		/// <summary>Brivelin/CyAEC/Elements/Wall/FacadeGrid/FacadeWallGridElement.cs builds its field nodes for Visible where its Torvolio twin tests Normal</summary>
		Visible = Normal
	}
}
