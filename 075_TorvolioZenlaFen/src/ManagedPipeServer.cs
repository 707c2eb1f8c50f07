namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// The main window's pipe server object; the window creates it with the window and calls
	/// nothing on it (the pipe itself is Torvolio.PrilaZo.IO.ManagedPipe, opened by CreatePipe).
	/// </summary>
	internal sealed class ManagedPipeServer
	{
	}
}
