/*
 * Declares eight event handler signatures for the controls, each taking a sender and its own
 * event-args type. SelectionChangedEventHandler and StructuredItemEventHandler share
 * StructuredItemEventArgs, so one handler method fits both.
 */
namespace Torvolio.CyGUI.Controls
{
	public delegate void CatalogItemEventHandler(object sender, CatalogItemEventArgs e);
	public delegate void CatalogPathEventHandler(object sender, CatalogPathEventArgs e);
	public delegate void FileChangedEventHandler(object sender, FileChangedEventArgs e);
	public delegate void PenWidthChangedEventHandler(object sender, PenWidthChangedEventArgs e);
	public delegate void SelectionChangedEventHandler(object sender, StructuredItemEventArgs e);
	public delegate void StructuredItemEventHandler(object sender, StructuredItemEventArgs e);
	public delegate void TextDataChangedEventHandler(object sender, TextDataChangedEventArgs e);
	public delegate void TextVariableInsertEventHandler(object sender, TextVariableInsertEventArgs e);
}
