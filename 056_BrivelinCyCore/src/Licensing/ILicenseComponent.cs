namespace Torvolio.CyCore.Licensing
{
	/// <summary>
	/// A licensed part of the application (the application itself, a plug-in): its licence state
	/// and trial days, read from its licence file.
	/// </summary>
	public interface ILicenseComponent
	{
		string ApplicationID { get; }

		bool IsLicensed { get; }

		/// <summary>
		/// The days left of the trial; 0 or less when it has run out.
		/// </summary>
		int TrialDaysLeft { get; }

		bool TrialExpired { get; }

		/// <summary>
		/// Reads the licence file; the result is the licence check's error code (0: read).
		/// </summary>
		int ReadLicenseFile(string path);
	}
}
