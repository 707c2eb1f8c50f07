namespace Torvolio.CyCore
{
	/// <summary>
	/// Asks for the cursor a tool shows (BaseObject.CursorRequest).
	/// </summary>
	public delegate void CursorRequestEventHandler(object source, CursorRequestEventArgs eventArgs);
}
