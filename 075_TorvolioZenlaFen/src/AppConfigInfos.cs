namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// The main window's information about the application configuration; the window creates it
	/// with the window and calls nothing on it.
	/// </summary>
	internal sealed class AppConfigInfos
	{
	}
}
