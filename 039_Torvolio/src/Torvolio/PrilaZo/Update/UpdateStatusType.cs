namespace Torvolio.PrilaZo.Update {
    /// <summary>
    /// Values rise in steps of ten, so states can be ordered numerically and new ones inserted
    /// between them.
    /// </summary>
    public enum UpdateStatusType {
        Undefined,
        Confirmed = 10,
        DownloadInitialized = 20,
        DownloadInProgress = 30,
        DownloadCompleted = 40,
        DownloadFailed = 50,
        InstallationConfirmed = 60,
        /// <summary>
        /// Numerically after InstallationConfirmed, though declared later than DownloadCompleted.
        /// </summary>
        DownloadValidated = 70,
        InstallationInitialized = 80,
        InstallationCompleted = 90,
        // the install-now choice of 056 CommonInfoDialog.cs
        InstallationRequested = 100,
        // 039 UpdateManager.cs HasAnyFillableEntries: "any non-installed components (=undefined) can be installed"; the
        // dialog lists the same new components of the category under None (056 CommonInfoDialog.cs FillInfoListBox)
        None = Undefined,
        // 056 CommonInfoDialog.cs: "Saves the DownloadRequested flags just set, so the background download logic can see
        // them"; that logic downloads the Confirmed components (039 UpdateManager.cs DownloadConfirmedComponents)
        DownloadRequested = Confirmed,
    }
}
