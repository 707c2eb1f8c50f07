namespace Torvolio.PrilaZo.Configuration {
    /// <summary>
    /// Members take implicit values from zero in order, so inserting one renumbers those after it.
    /// </summary>
    public enum CyConfigStorageType {
        LocalUserAppData,
        AllUsersAppData,
        TempPath,
        AppPath,
    }
}
