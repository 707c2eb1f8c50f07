namespace Torvolio.CyCore
{
	/// <summary>
	/// The special edition that is enabled: its customer's name, null while no special edition's key has
	/// verified (see AppProtectionMan.SetSpecialEdition).
	/// </summary>
	internal static class EditionInfo
	{
		internal static string Customer = null;
	}
}
