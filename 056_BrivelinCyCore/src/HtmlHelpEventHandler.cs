namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles a request for the help entry of a command (see <see cref="Application.ShowHtmlHelp"/>).
	/// </summary>
	public delegate void HtmlHelpEventHandler(HtmlHelpEventHandlerArgs args);
}
