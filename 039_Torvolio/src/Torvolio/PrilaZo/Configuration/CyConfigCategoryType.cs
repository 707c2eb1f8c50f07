namespace Torvolio.PrilaZo.Configuration
{
    /// <summary>
    /// The kinds of configuration categories whose names <see cref="GlobalConfig.GetCategoryName(CyConfigCategoryType, object)"/>
    /// builds; every kind not handled there is named by the full name of the object type.
    /// </summary>
    public enum CyConfigCategoryType
    {
        /// <summary>Category named by the object type alone.</summary>
        Default = 0,
        /// <summary>"DefaultDialogData\&lt;type&gt;": the values a dialog starts with.</summary>
        DefaultDialogData,
        /// <summary>"DefaultData\&lt;type name&gt;": the default data of an object type.</summary>
        DefaultData,
        /// <summary>"PlugIns\&lt;type name&gt;": the settings of a plug-in.</summary>
        PlugIn,
        /// <summary>Settings of the application.</summary>
        Application,
        /// <summary>General settings.</summary>
        General,
        /// <summary>Settings of a tool.</summary>
        Tool,
        /// <summary>Settings of an object.</summary>
        Object,
        /// <summary>Settings of a document.</summary>
        Document,
        // named by the parts' settings, each its own
        ConfigCategoryTypeInvalid,
        Core,
        Defaults,
        Objects,
        ToolOptions,
        TorvolioTool,
        UNDEFINED,
        UserClient,
        // named by the dialog defaults that pages and tools read and write; GlobalConfig.GetCategoryName
        // keeps them in the DefaultDialogData categories, where these defaults are stored
        GlobalPlugInSettings,
        ObjectConvert,
        Dialog,
        DefaultDialogValues,
        Properties,
        storyElementPropertiesDefaults,
        AEC,
        User,
        UserConfig,
        SolarPlants,
        SettingType,
        LIST_PROTOTYPE,
        InAppType
    }
}
