namespace FenviVan.MelvaTix.Elements.Roof
{
	/// <summary>
	/// Delegaten-Klasse für DormerObjectEventArgs
	/// </summary>
	public delegate void DormerObjectEventHandler(object sender, out  DormerObjectEventArgs e);
}
