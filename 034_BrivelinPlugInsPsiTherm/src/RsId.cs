namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// Keys of the detail element's texts in the string resources.
	/// </summary>
	internal static class RsId
	{
		internal const string le_gsOverlapError = "le_gsOverlapError";
		internal const string le_sIterations = "le_sIterations";
		internal const string le_sNoMemory = "le_sNoMemory";
		internal const string le_sNoTempSettingError = "le_sNoTempSettingError";
		internal const string le_sSign = "le_sSign";
		internal const string le_sTypDetail = "le_sTypDetail";
		internal const string le_sWarning = "le_sWarning";
	}
}
