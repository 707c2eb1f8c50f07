using System;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// Handles the click on a <see cref="MenuEntry"/> in the active view; state is the checked
	/// state of a check entry.
	/// </summary>
	public delegate void MenuEntryClickEventHandler(IView view, Guid entryID, bool state);
}
