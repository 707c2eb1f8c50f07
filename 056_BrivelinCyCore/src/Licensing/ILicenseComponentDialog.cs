namespace Torvolio.CyCore.Licensing
{
	/// <summary>
	/// How a licensed part shows in the licence dialog.
	/// </summary>
	public interface ILicenseComponentDialog
	{
		/// <summary>
		/// True when the part is listed in the licence dialog.
		/// </summary>
		bool ShowLicense { get; }

		/// <summary>
		/// True when the part's licence can't be entered (shown disabled).
		/// </summary>
		bool DisabledLicense { get; }
	}
}
