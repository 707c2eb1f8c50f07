namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the applying of dialog data to an object; the handler may cancel it.
	/// </summary>
	public delegate void ApplyingDataCancelEventHandler(object sender, ApplyingDataCancelEventArgs eventArgs);
}
