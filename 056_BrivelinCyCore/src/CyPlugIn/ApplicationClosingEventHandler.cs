using System.ComponentModel;

namespace Torvolio.CyPlugIn
{
	/// <summary>
	/// Handles the closing of the application; a plug-in may keep it open (Cancel).
	/// </summary>
	public delegate void ApplicationClosingEventHandler(CancelEventArgs e);
}
