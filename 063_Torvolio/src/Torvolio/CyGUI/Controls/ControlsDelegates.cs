namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Single clicks and double clicks share the same args type.
	/// </summary>
	public delegate void CarouselItemClicked(object sender, CarouselItemClickedEventArgs e);
	public delegate void CarouselItemDoubleClicked(object sender, CarouselItemClickedEventArgs e);
	public delegate void CatalogItemEventHandler(object sender, CatalogItemEventArgs e);
	public delegate void CatalogPathEventHandler(object sender, CatalogPathEventArgs e);
	public delegate void FileChangedEventHandler(object sender, FileChangedEventArgs e);
	public delegate void PenWidthChangedEventHandler(object sender, PenWidthChangedEventArgs e);
	/// <summary>
	/// Selection changes reuse the structured-item args, so the selection is reported through
	/// StructuredItemEventArgs.
	/// </summary>
	public delegate void SelectionChangedEventHandler(object sender, StructuredItemEventArgs e);
	public delegate void StructuredItemEventHandler(object sender, StructuredItemEventArgs e);
	public delegate void TextDataChangedEventHandler(object sender, TextDataChangedEventArgs e);
	/// <summary>
	/// Raised when a text variable is to be inserted into the text.
	/// </summary>
	public delegate void TextVariableInsertEventHandler(object sender, TextVariableInsertEventArgs e);
}
