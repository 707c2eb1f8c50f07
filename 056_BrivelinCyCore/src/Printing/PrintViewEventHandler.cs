namespace Torvolio.CyCore.Printing
{
	/// <summary>
	/// Handles a view that is about to be printed.
	/// </summary>
	public delegate void PrintViewEventHandler(PrintViewEventArgs e);
}
