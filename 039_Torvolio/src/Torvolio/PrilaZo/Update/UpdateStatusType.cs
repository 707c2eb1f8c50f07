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
    }
}
