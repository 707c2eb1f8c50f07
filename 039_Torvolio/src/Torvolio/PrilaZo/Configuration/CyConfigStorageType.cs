namespace Torvolio.PrilaZo.Configuration {
    /// <summary>
    /// Members take implicit values from zero in order, so inserting one renumbers those after it.
    /// </summary>
    public enum CyConfigStorageType {
        LocalUserAppData,
        AllUsersAppData,
        TempPath,
        AppPath,
        EmbeddedResource,
        // 078_Torvolio/src/Torvolio/PlugIns/PowerPlan/PowerPlan.cs:261 says that the file of the user's data under
        // User is in "the user AppData folder".
        User = LocalUserAppData,
    }
}
