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
        // 041_Torvolio/src/Torvolio/PlugIns/Converter: Converter.cs and Online3DObjects/Object3DWebSettings.cs build the
        // path of the same link file under User and under LocalUser.
        LocalUser = LocalUserAppData,
        // the tables shipped with the program (060 AECManager.cs); GlobalConfig.GetLocalStoragePath gives the program's folder
        Resource = EmbeddedResource + 1,
        // the diagnostics' defaults file (025 TestDialog.cs); GlobalConfig.GetLocalStoragePath gives the user's folder
        AddOnOption = EmbeddedResource + 2,
    }
}
