namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// The encrypted licence ids, separators, file names and message texts that SevLockApi compares and decrypts.
	/// Their values are hidden strings of the product and are not among the files: each holds a "#" placeholder
	/// instead, which no encrypted key equals and which decrypts to an empty string, so no licence is granted.
	/// </summary>
	internal static class Constants
	{
		internal const string AppSep = "#AppSep";
		internal const string LicensePolyFil = "#LicensePolyFil";
		internal const string LicenseStandard = "#LicenseStandard";
		internal const string LicenseStandardPolyFil = "#LicenseStandardPolyFil";
		internal const string LicenseStandardSigFil = "#LicenseStandardSigFil";
		internal const string LicenseStandardSjnFil = "#LicenseStandardSjnFil";
		internal const string MsgTxtCaption = "#MsgTxtCaption";
		internal const string MsgTxtFileLicense = "#MsgTxtFileLicense";
		internal const string MsgTxtNoFl1 = "#MsgTxtNoFl1";
		internal const string MsgTxtNoFl2 = "#MsgTxtNoFl2";
		internal const string SeDNetFileName = "#SeDNetFileName";
		internal const string SeLoDLLType = "#SeLoDLLType";
		internal const string SeLoSplitCharLicNo01 = "#SeLoSplitCharLicNo01";
		internal const string SeyetFileName = "#SeyetFileName";
		internal const string StrLicSep = "#StrLicSep";
		internal const string YearPrefix = "#YearPrefix";
	}
}
