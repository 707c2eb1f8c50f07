namespace FenviVan.MelvaTix.Tools
{
	/// <summary>
	/// Art eines numerischen Eingabewertes
	/// </summary>
	public enum eRennotraNumericValueType
	{
		/// <summary>
		/// Nothing means the value has no unit; otherwise angle or length.
		/// </summary>
		Nothing,
		Angle,
		Length,
		PIXEL,
		FLAT,
		Generic
	}
}
