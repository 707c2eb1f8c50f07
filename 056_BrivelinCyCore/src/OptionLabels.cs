namespace Torvolio.CyCore
{
	/// <summary>
	/// Typed access to the texts of the file options (titles of save errors) in the strings
	/// resource of the core.
	/// </summary>
	internal static class OptionLabels
	{
		internal static string SaveError { get { return ResourceHelper.GetString("SaveError"); } }
		internal static string SaveSymbolGeneralErrMsg { get { return ResourceHelper.GetString("SaveSymbolGeneralErrMsg"); } }
	}
}
