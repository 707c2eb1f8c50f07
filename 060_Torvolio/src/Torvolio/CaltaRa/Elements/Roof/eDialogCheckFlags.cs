namespace Torvolio.CaltaRa.Elements.Roof
{
	/// <summary>
	/// Dialog sub type a roof style passes to its dialog data: eEmpty (0) asks for no checks.
	/// </summary>
	public enum eDialogCheckFlags
	{
		eEmpty = 0
	}
}
