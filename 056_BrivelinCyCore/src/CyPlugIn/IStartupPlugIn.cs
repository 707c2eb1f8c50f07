namespace Torvolio.CyPlugIn
{
	/// <summary>
	/// A plug-in that has something to show once the main window is up (a start wizard, a start
	/// page): <see cref="Torvolio.CyCore.Application.ShowStartupPlugIns"/> calls
	/// <see cref="OnStartup"/> of each loaded plug-in whose <see cref="ShowOnStartup"/> is true.
	/// </summary>
	public interface IStartupPlugIn
	{
		void OnStartup();

		bool ShowOnStartup { get; }
	}
}
