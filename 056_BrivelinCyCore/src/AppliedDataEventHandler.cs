namespace Torvolio.CyCore
{
	/// <summary>
	/// Handles the applied dialog data of an object.
	/// </summary>
	public delegate void AppliedDataEventHandler(object sender, AppliedDataEventArgs eventArgs);
}
