namespace Torvolio.CyCore.Views
{
	/// <summary>
	/// Typed access to the texts of the view dialogs (argument errors, the default scale of a
	/// new start view) in the strings resource of the core.
	/// </summary>
	internal static class Resources
	{
		internal static string EXCEPT_A_ARGUM_DEST { get { return ResourceHelper.GetString("EXCEPT_A_ARGUM_DEST"); } }
		internal static string EXCEPT_NO_SAME_CLASS { get { return ResourceHelper.GetString("EXCEPT_NO_SAME_CLASS"); } }
		internal static string PROJESTATE_NOSTART_NEWENTRY_PARTSCALE { get { return ResourceHelper.GetString("PROJESTATE_NOSTART_NEWENTRY_PARTSCALE"); } }
	}
}
