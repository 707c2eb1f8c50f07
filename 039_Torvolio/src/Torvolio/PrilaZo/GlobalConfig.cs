/*
 * Holds the program's process-wide settings as static state. It picks the thread culture, builds
 * the unit table, creates several configuration stores on first use, and registers the folders
 * each file type and file category is searched in. Initialize sets the culture from the registry
 * and the language subfolders beside the executable, then builds the units from a culture-specific
 * file, so the culture has to be chosen before AppCulturePath is used. ReadExeConfigFile reads the
 * application settings, registers catalog, AEC, database and local folders with IOManager, and
 * ends in InitUserPaths, which sets and creates each user folder. The configuration properties
 * build their store under a lock on the CyConfig type and keep it for later reads.
 */
extern alias Wmi;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;
using System.Management;
using System.Drawing;
using System.Drawing.Design;
using System.ServiceProcess;
using System.Security;
using System.Security.Permissions;
using System.Security.Policy;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Resources;
using System.Xml.Serialization;
using System.Diagnostics;

using NineRays.Obfuscator;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Win32;
using Torvolio.PrilaZo.Resources;
using Torvolio.PrilaZo.IO;
using System.Linq;

namespace Torvolio.PrilaZo
{
    public sealed class GlobalConfig
    {
        // The names the program's files read the object folders under (the railings', fences', power plan's and
        // mesh objects' files): each has a register of its own with the object folders.
        private static readonly CyFileType[] ObjectFileTypes = { CyFileType.CyAsciiFile, CyFileType.G3DFileType, CyFileType.Object3D,
            CyFileType.InteriorObjects, CyFileType.ModelData, CyFileType.SymbolFile3D, CyFileType.SceneNode3DFile, CyFileType.ObjectsD3D, CyFileType.ObjectFile };
        // The names the program's files read the texture and material folders under (the fill bitmaps, the
        // diagnostics' texture index, the object converter's materials).
        private static readonly CyFileType[] ImageFileTypes = { CyFileType.BitmapFile, CyFileType.Map };
        /// <summary>
        /// Paired with CyFileType.Material in every catalog, database, local and user-folder
        /// registration below, so the material folders are found under these types as well.
        /// </summary>
        private static readonly CyFileType[] MaterialFileTypes = { CyFileType.MaterialFile };

        #region Const
        public const string CyViewerInteropMessage = "BrimezaCyViewerInterop";        
        public const int DefaultLCID = 1031;
        public const int FallbackLCID = 2057;
        /// <summary>
        /// Registry value name that Initialize reads the preferred language from.
        /// </summary>
        public const string LanguageKey = "Language";
        #endregion

        #region Members
        /// <summary>
        /// The CyConfig fields stay null until their property is first read. PresetConfig stays
        /// null while its file is missing. SolarConfig and FacadeConfig stay null after a logged
        /// failure. In each of these cases creation is tried again on the next read.
        /// </summary>
        private static CyConfig m_UserConfig = null;
        /// <summary>
        /// Starts as LocalUserAppData and is replaced by the ConfigStorageType setting, which is
        /// read both in ReadStorageTypeSetting and in ReadExeConfigFile; GetLocalStoragePath(bool)
        /// and InitUserPaths resolve their folders through it.
        /// </summary>
        private static CyConfigStorageType m_StorageType = CyConfigStorageType.LocalUserAppData;
        /// <summary>
        /// Replaced by the LoggingLevel setting; ReadExeConfigFile reads it before the render
        /// timings, so the verbose message there already follows the configured level.
        /// </summary>
        private static LoggingLevelType m_LoggingLevel = LoggingLevelType.Release;
        private static CyConfig m_PresetConfig = null;
        private static CyConfig m_SolarConfig = null;
        private static CyConfig m_FacadeConfig = null;
        private static CyConfig m_ViewTemplateConfig = null;
        /// <summary>
        /// Both defaults can be overridden by DefaultTabbedMdiManagerState and DefaultRibbonState;
        /// a value other than true or false makes bool.Parse throw out of ReadExeConfigFile.
        /// </summary>
        private static bool m_DefaultTabbedMdiManagerState = true;
        private static bool m_DefaultRibbonState = false;

        /// <summary>
        /// The Data directory below the application startup path.
        /// </summary>
        private static readonly string m_AppDataPath = Path.Combine(Application.StartupPath, "Data");
        /// <summary>
        /// Set by ReadExeConfigFile, InitUserPaths and InitLicensesPath respectively; each stays
        /// null until its method runs.
        /// </summary>
        private static string m_CatalogPath = null;
        private static string m_DatabasePath = null;
        private static string m_UpdatePath = null;
        private static string m_LicensesPath = null;
        /// <summary>
        /// One list for the whole process, filled by ReadExeConfigFile from the catalog's AEC sub
        /// path; its first entry is also added to the object types' search paths.
        /// </summary>
        private static readonly PathList m_AECPaths = new PathList();

        /// <summary>
        /// Indexed by the integer value of a UnitType; filled by InitializeUnits during Initialize
        /// and null before that.
        /// </summary>
        private static Unit[] m_Units = null;
        /// <summary>
        /// Taken from the UI culture when the type is first used and taken again at the start of
        /// ReadExeConfigFile, so a culture set by Initialize shows here once ReadExeConfigFile has
        /// run after it.
        /// </summary>
        private static int m_CurrentLCId = Thread.CurrentThread.CurrentUICulture.LCID;

        /// <summary>
        /// Defaults in milliseconds; ReadExeConfigFile replaces all three together from the
        /// RenderTimings setting.
        /// </summary>
        private static int m_RenderDrawTimeOut = 600;
        private static int m_RenderDrawFastTimeOut = 120;
        private static int m_RenderAbortTimeOut = 40;
        /// <summary>
        /// Bit flags read from the AppFlags setting as one integer; BackupSolids and
        /// DisableUndoRedo each test a single bit of it.
        /// </summary>
        private static GlobalConfigFlags m_ConfigFlags = GlobalConfigFlags.None;

        public static char RelativePathAsteriskChar = '*';
        /// <summary>
        /// Culture name that Initialize applies to CurrentCulture when the chosen language string
        /// is empty.
        /// </summary>
        public static string LanguageDefault = "en-GB";
        #endregion

        #region Construction
        /// <summary>
        /// Private constructor; every member is static, so no instance is ever made.
        /// </summary>
        private GlobalConfig()
        {
        }

        /// <summary>
        /// Initializes the application data that is essential for starting the application.
        /// </summary>
        public static void Initialize()
        {
            // Reads only the storage type, outside the try below, so a non-numeric
            // ConfigStorageType throws out of Initialize instead of being logged.
            ReadStorageTypeSetting();

            // Verify culture info
            try
            {
                // Searching for the current language
                string language = RegistryAccess.GetStringRegistryValue(LanguageKey, Thread.CurrentThread.CurrentUICulture.Name);

                // Searching available languages
                List<string> languages = new List<string>(Directory.GetDirectories(Path.GetDirectoryName(Application.ExecutablePath)));
                // The available languages are the names of the subfolders next to the executable,
                // so a language counts as available when a folder named, for example, de-DE exists
                // there.
                for (int i = 0; i < languages.Count; i++)
                {
                    languages[i] = Path.GetFileName(languages[i]);
                }

                // Searching for an allowed appropriate fallback languages
                if (!languages.Contains(language))
                {
                    // A language without its own folder is mapped by prefix: fr-CA becomes fr-FR
                    // and de-AT becomes de-DE without checking that those folders exist, en-CA
                    // becomes en-US only when an en-US folder exists, and any other language, for
                    // example es-ES, becomes en-GB.
                    if (language.StartsWith("fr"))
                        language = "fr-FR";
                    else if (language.StartsWith("de"))
                        language = "de-DE";
                    else if (language == "en-CA" && languages.Contains("en-US"))
                        language = CultureInfo.GetCultureInfo("en-US").ToString();
                    else
                        language = CultureInfo.GetCultureInfo("en-GB").ToString();
                }

                if (!string.IsNullOrEmpty(language))
                {
                    // Both cultures are set, so formatting and resource lookup follow the same
                    // language; AppCulturePath follows CurrentCulture and therefore this choice.
                    Thread.CurrentThread.CurrentCulture = new CultureInfo(language);
                    Thread.CurrentThread.CurrentUICulture = new CultureInfo(language);
                }
                else
                {
                    // Only the formatting culture is set here; the UI culture keeps its previous
                    // value.
                    Thread.CurrentThread.CurrentCulture = new CultureInfo(LanguageDefault);
                }
            }
            catch (Exception ex)
            {
                // A failure anywhere in the culture step, such as an unreadable folder or an
                // unknown culture name, is logged, and startup goes on with the thread's cultures
                // as they were when it failed.
                Logging.Log(null, ex);
            }

            // Runs after the culture is set, because the unit file is looked up in AppCulturePath,
            // which follows the current culture.
            InitializeUnits();

            // Reads UserConfig, so the user configuration is loaded here at the latest.
            CheckNVidiaGraphicsCard();
        }

        /// <summary>
        /// Looks for a WMI video controller whose Description contains the vendor string and, on a
        /// match, starts NvSettings.exe from the executable's folder. A Checked value in the
        /// NVidiaChecked user category makes later calls only log and return. The value is written
        /// only after the query loop completes without an exception. The empty catch swallows any
        /// exception, which leaves the value unset, so the check runs again on the next call.
        /// </summary>
        private static void CheckNVidiaGraphicsCard()
        {
            // Looked up with false, so the category can be null, which is treated as not yet
            // checked.
            CyConfigCategory nvidiaChecked = UserConfig.Categories["NVidiaChecked", false];
            bool isChecked = nvidiaChecked == null ? false : nvidiaChecked.GetValue<bool>("Checked", false);
            if (isChecked)
            {
                NVIDIALogging.Log("Nvidia graphics adapter already proofed.");
                return;
            }

            if (!isChecked)
            {
                bool nvidiaGPUDetected = false;
                try
                {
                    // Detect Nvidia
                    var searcher = new Wmi::System.Management.ManagementObjectSearcher("SELECT * FROM Win32_VideoController");
                    // Each controller's properties are scanned for Description; the break ends the
                    // scan of that controller's properties only.
                    foreach (var videoChip in searcher.Get())
                    {
                        foreach (var prop in videoChip.Properties)
                        {
                            // The description is lowercased before the comparison, so the match
                            // ignores case.
                            if (prop.Name == "Description" && prop.Value.ToString().ToLower().Contains("nvidia"))
                            {
                                nvidiaGPUDetected = true;
                                string path = Path.GetDirectoryName(Application.ExecutablePath);
                                path = Path.Combine(path, "NvSettings.exe");
                                Process p = Process.Start(path);
                                break;
                            }
                        }
                    }
                    if (!nvidiaGPUDetected)
                    { 
                        NVIDIALogging.Log("No Nvidia graphics adapter detected.");
                    }
                          
                    
                    // The value is stored only when the category did not exist before; looking it
                    // up with true yields a category to write into.
                    if (nvidiaChecked == null)
                    {
                        nvidiaChecked = UserConfig.Categories["NVidiaChecked", true];
                        nvidiaChecked.SetValue("Checked", true);
                    }                     
                }
                catch
                {
                }
            }
            else
            {
                NVIDIALogging.Log("Threaded optimized");
            }
        }

        private static void automaticChecker_Completed(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// Gets the user configuration.
        /// </summary>
        public static CyConfig UserConfig
        {
            get 
            {
                // Built once; every later read returns the same instance.
                if (m_UserConfig == null)
                {
                    lock (typeof(CyConfig))
                    {
                        // The user configuration is created with the flag set to true, unlike the
                        // preset and read-only configurations. Right after loading, every category
                        // and option name is rewritten recursively, so callers only ever see names
                        // with "Torvolio" in place of "Brivelin".
                        m_UserConfig = new CyConfig(ResourceHelper.GetString("strUserConfigName"), true);

                        // Only the top-level categories are visited here;
                        // ChangeUserConfigNameSpaces descends into each one's subcategories
                        // itself.
                        for (int i = 0; i < m_UserConfig.Categories.Count; i++)
                            ChangeUserConfigNameSpaces(m_UserConfig.Categories[i]);
                    }
                }

                return m_UserConfig; 
            }
        }

        /// <summary>
        /// Renames one category tree depth-first: its subcategories are handled first, then the
        /// category's own name, then its direct options, so one call per top-level category covers
        /// every level.
        /// </summary>
        [NotObfuscate]
        private static void ChangeUserConfigNameSpaces(CyConfigCategory userConfigCategory)
        {
            for (int i = 0; i < userConfigCategory.Categories.Count; i++)
            {
                ChangeUserConfigNameSpaces(userConfigCategory.Categories[i]);
            }

            // Every occurrence of "Brivelin" in a name is replaced, not only a leading one.
            if (userConfigCategory.ItemName.Contains("Brivelin"))
            {
                userConfigCategory.ItemName = userConfigCategory.ItemName.Replace("Brivelin", "Torvolio");
            }

            for (int j = 0; j < userConfigCategory.Options.Count; j++)
            {
                CyConfigOption userConfigOption = userConfigCategory.Options[j];
                if (userConfigOption.ItemName.Contains("Brivelin"))
                {
                    userConfigOption.ItemName = userConfigOption.ItemName.Replace("Brivelin", "Torvolio");
                }
            }
        }

        /// <summary>
        /// Alias to the user configuration category list.
        /// </summary>
        public static CyConfigCategoryCollection Categories
        {
            // Every access goes through UserConfig, so the first read of Categories also loads the
            // user configuration.
            get { return UserConfig.Categories; }
        }

        /// <summary>
        /// Gets the local storage type
        /// </summary>
        public static CyConfigStorageType StorageType
        {
            get { return m_StorageType; }
        }

        /// <summary>
        /// Gets the logging level.
        /// </summary>
        public static LoggingLevelType LoggingLevel
        {
            get { return m_LoggingLevel; }
        }

        /// <summary>
        /// Gets the default state of the tabbed MDI manager.
        /// </summary>
        public static bool DefaultTabbedMdiManagerState
        {
            get { return m_DefaultTabbedMdiManagerState; }
        }

        /// <summary>
        /// Gets the default state of the ribbon panel.
        /// </summary>
        public static bool DefaultRibbonState
        {
            get { return m_DefaultRibbonState; }
        }

        /// <summary>
        /// Gets the read-only preset configuration.
        /// </summary>
        public static CyConfig PresetConfig
        {
            get
            {
                if (m_PresetConfig == null)
                {
                    // The preset file is taken from the culture folder, for example the startup
                    // folder plus de-DE plus the preset name and extension; while it is missing,
                    // null is returned and the file is checked again on the next read.
                    string path = Path.Combine(AppCulturePath, ResourceHelper.GetString("strPresetConfigName") + CyConfig.DefaultConfigExtension);
                    if (File.Exists(path))
                    {
                        lock (typeof(CyConfig))
                        {
                            m_PresetConfig = new CyConfig(path);
                            m_PresetConfig.ReadOnly = true;
                        }
                    }
                }

                return m_PresetConfig;
            }
        }

        /// <summary>
        /// Returns the current MS Windows language ID.
        /// </summary>
        public static int CurrentLCID
        {
            get { return m_CurrentLCId; }
        }

        /// <summary>
        /// Returns the application top-level data directory.
        /// </summary>
        public static string AppDataPath
        {
            get { return m_AppDataPath; }
        }

        /// <summary>
        /// Returns the application culture data directory.
        /// </summary>
        public static string AppCulturePath
        {
            // Application.CurrentCulture is the thread's CurrentCulture, so this folder follows
            // the culture chosen in Initialize, for example the startup folder plus de-DE.
            get { return Path.Combine(Application.StartupPath, Application.CurrentCulture.Name); }
        }

        /// <summary>
        /// Returns the application plug-in directory.
        /// </summary>
        public static string AppPlugInPath
        {
            // The folder name comes from the dirPlugIns resource string, so it can differ per
            // culture.
            get { return Path.Combine(Application.StartupPath, ResourceHelper.GetString("dirPlugIns")); }
        }

        /// <summary>
        /// Returns the application plug-in culture directory.
        /// </summary>
        public static string AppPlugInCulturePath
        {
            get { return Path.Combine(AppPlugInPath, Application.CurrentCulture.Name); }
        }

        /// <summary>
        /// Returns the directory that stores all temporary data that is needed by this application.
        /// </summary>
        public static string TempDataPath
        {
            // Always the temp folder plus the ConfigSubPath setting or CyConfig.DefaultSubPath,
            // whatever storage type is configured.
            get { return GetLocalStoragePath(CyConfigStorageType.TempPath, true); }
        }

        /// <summary>
        /// Returns the directory that stores the shared catalog (objects, materials, etc.).
        /// </summary>
        public static string CatalogPath
        {
            // Null until ReadExeConfigFile runs; after that, the configured Catalog-DataPath when
            // that folder exists, otherwise the parent of the executable's folder.
            get { return m_CatalogPath; }
        }

        /// <summary>
        /// Returns the hidden database directory.
        /// </summary>
        public static string DatabasePath
        {
            get { return m_DatabasePath; }
        }

        /// <summary>
        /// Returns the help file path.
        /// </summary>
        public static string HelpFilePath
        {
            get 
            {
                // Falls back to CACAD.chm when HelpFileName is unset or empty. The culture folder
                // takes precedence over the startup folder. The startup-folder path is returned
                // even when the file does not exist there either.
                string helpFileName = ConfigurationManager.AppSettings["HelpFileName"];
                if (string.IsNullOrEmpty(helpFileName))
                    helpFileName = "CACAD.chm";
                string localPath = Path.Combine(AppCulturePath, helpFileName);
                if (!File.Exists(localPath))
                    localPath = Path.Combine(Application.StartupPath, helpFileName); 
                return localPath;
            }      
        }

        /// <summary>
        /// Returns the directory that stores the shared update files.
        /// </summary>
        public static string UpdatePath
        {
            get { return m_UpdatePath; }
        }

        /// <summary>
        /// Returns the directory that stores the license files.
        /// </summary>
        public static string LicensesPath
        {
            get { return m_LicensesPath; }
        }

        /// <summary>
        /// Returns the AEC paths.
        /// </summary>
        public static PathList AECPaths
        {
            // Always the same list instance; the field is readonly and ReadExeConfigFile fills it.
            get { return m_AECPaths; }
        }

        /// <summary>
        /// Returns the array of available units.
        /// </summary>
        public static Unit[] Units
        {
            // Null until Initialize has run InitializeUnits.
            get { return m_Units; }
        }

        /// <summary>
        /// Solar simulation configuration.
        /// </summary>
        public static CyConfig SolarConfig
        {
            get
            {
                // The culture folder's file is used when present; otherwise the configuration is
                // created by name with AppPath storage. If either throws, the error is logged,
                // null is returned, and creation is tried again on the next read.
                if (m_SolarConfig == null)
                {
                    lock (typeof(CyConfig))
                    {
                        try
                        {
                            string path = Path.Combine(AppCulturePath, ResourceHelper.GetString("strSolarConfigName") + CyConfig.DefaultConfigExtension);
                            if (File.Exists(path))
                                m_SolarConfig = new CyConfig(path);
                            else
                                m_SolarConfig = new CyConfig(ResourceHelper.GetString("strSolarConfigName"), false, CyConfigStorageType.AppPath);
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(null, ex);
                        }
                    }
                }

                return m_SolarConfig;
            }
        }

        /// <summary>
        /// Facade configuration.
        /// </summary>
        public static CyConfig FacadeConfig
        {
            get
            {
                // Same lookup as SolarConfig with the facade configuration name: culture file
                // first, then the AppPath store, null after a logged failure.
                if (m_FacadeConfig == null)
                {
                    lock (typeof(CyConfig))
                    {
                        try
                        {
                            string path = Path.Combine(AppCulturePath, ResourceHelper.GetString("strFacadeConfigName") + CyConfig.DefaultConfigExtension);
                            if (File.Exists(path))
                                m_FacadeConfig = new CyConfig(path);
                            else
                                m_FacadeConfig = new CyConfig(ResourceHelper.GetString("strFacadeConfigName"), false, CyConfigStorageType.AppPath);
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(null, ex);
                        }
                    }
                }

                return m_FacadeConfig;
            }
        }

        /// <summary>
        /// ViewVisibility templates.
        /// </summary>
        public static CyConfig ViewVisibilityTemplates
        {
            get
            {
                if (m_ViewTemplateConfig == null)
                {
                    lock (typeof(CyConfig))
                    {
                        // Created by name with the flag true, like the user configuration, but its
                        // category and option names are not rewritten.
                        m_ViewTemplateConfig = new CyConfig(ResourceHelper.GetString("strViewVisibilitiesConfigName"), true);
                    }
                }

                return m_ViewTemplateConfig;
            }
        }

        /// <summary>
        /// Returns the render timeout in milliseconds.
        /// </summary>
        public static int RenderDrawTimeOut
        {
            // 600 by default, or the first of the three RenderTimings numbers.
            get { return m_RenderDrawTimeOut; }
        }

        /// <summary>
        /// Returns the fast render timeout in milliseconds, used for animations and dynamic previews.
        /// </summary>
        public static int RenderDrawFastTimeOut
        {
            // 120 by default, or the second RenderTimings number.
            get { return m_RenderDrawFastTimeOut; }
        }

        /// <summary>
        /// Returns the render abort timeout in milliseconds.
        /// </summary>
        public static int RenderAbortTimeOut
        {
            // 40 by default, or the third RenderTimings number.
            get { return m_RenderAbortTimeOut; }
        }

        /// <summary>
        /// Determines whether object solids are backuped in geometry manipulaton processes.
        /// </summary>
        public static bool BackupSolids
        {
            // True only when the BackupSolids bit is set in the AppFlags value.
            get { return ((m_ConfigFlags & GlobalConfigFlags.BackupSolids) == GlobalConfigFlags.BackupSolids); }
        }

        /// <summary>
        /// Gets if undo/redo functionality is turned on/off.
        /// </summary>
        public static bool DisableUndoRedo
        {
            // True only when the DisableUndoRedo bit is set in the AppFlags value.
            get { return ((m_ConfigFlags & GlobalConfigFlags.DisableUndoRedo) == GlobalConfigFlags.DisableUndoRedo); }
        }

        /// <summary>
        /// Reads the external settings files.
        /// </summary>
        public static void ReadExeConfigFile()
        {
            ReadExeConfigFile(true);
        }

        /// <summary>
        /// Reads the external settings files.
        /// </summary>
        public static void ReadExeConfigFile(bool throwOnBadConfig)
        {
            // Read again so that CurrentLCID reflects the UI culture at this call, including one
            // set by an earlier Initialize.
            m_CurrentLCId = Thread.CurrentThread.CurrentUICulture.LCID;
            
            // Configuration storage type
            string configStorageType = ConfigurationManager.AppSettings["ConfigStorageType"];
            // int.Parse is not guarded here, so a non-numeric ConfigStorageType or LoggingLevel
            // throws out of this method before any folder is registered.
            if (!string.IsNullOrEmpty(configStorageType))
                m_StorageType = (CyConfigStorageType)int.Parse(configStorageType);

            // Logging
            string loggingLevel = ConfigurationManager.AppSettings["LoggingLevel"];
            if (!string.IsNullOrEmpty(loggingLevel))
                m_LoggingLevel = (LoggingLevelType)int.Parse(loggingLevel);

            // Render timings
            string renderTimings = ConfigurationManager.AppSettings["RenderTimings"];
            if (!string.IsNullOrEmpty(renderTimings))
            {
                try
                {
                    // RenderTimings holds three comma-separated integers: draw, fast and abort,
                    // for example 500,100,30. Any other count leaves all three defaults in place.
                    // The values are assigned one at a time, so with 500,x,30 the draw timeout
                    // becomes 500 before parsing x throws; the error is logged and the other two
                    // keep 120 and 40.
                    string[] numbers = renderTimings.Split(',');
                    if (numbers.Length == 3)
                    {
                        m_RenderDrawTimeOut = int.Parse(numbers[0]);
                        m_RenderDrawFastTimeOut = int.Parse(numbers[1]);
                        m_RenderAbortTimeOut = int.Parse(numbers[2]);
                        // Logged only at Verbose, which was read just above.
                        if (m_LoggingLevel == LoggingLevelType.Verbose)
                            Logging.Log(null, string.Format("*** Using custom render timings: {0}ms, {1}ms, {2}ms", m_RenderDrawTimeOut, m_RenderDrawFastTimeOut, m_RenderAbortTimeOut), LoggingType.Information);
                    }
                }
                catch (Exception ex)
                {
                    Logging.Log(null, ex);
                }
            }

            string appFlags = ConfigurationManager.AppSettings["AppFlags"];
            // AppFlags replaces the whole flag set at once; a non-numeric value throws like the
            // other integer settings.
            if (!string.IsNullOrEmpty(appFlags))
                m_ConfigFlags = (GlobalConfigFlags)int.Parse(appFlags);

            // Visualization
            string defaultTabbedMdiManagerState = ConfigurationManager.AppSettings["DefaultTabbedMdiManagerState"];
            // bool.Parse accepts true or false in any letter case; any other text throws.
            if (!string.IsNullOrEmpty(defaultTabbedMdiManagerState))
                m_DefaultTabbedMdiManagerState = bool.Parse(defaultTabbedMdiManagerState);

            // Visualization
            string defaultRibbonState = ConfigurationManager.AppSettings["DefaultRibbonState"];
            if (!string.IsNullOrEmpty(defaultRibbonState))
                m_DefaultRibbonState = bool.Parse(defaultRibbonState);

            #region Paths
            // Catalog directory
            m_CatalogPath = ConfigurationManager.AppSettings["Catalog-DataPath"];
            // An unset or nonexistent Catalog-DataPath falls back to the parent of the
            // executable's folder; for an executable in X\bin the catalog becomes X.
            if (string.IsNullOrEmpty(m_CatalogPath) || !Directory.Exists(m_CatalogPath))
            {
                m_CatalogPath = Path.GetDirectoryName(Application.ExecutablePath);
                m_CatalogPath = Path.GetDirectoryName(m_CatalogPath);
            }

            // Hidden database directory for files that must be accessed even in Data sets.
            m_DatabasePath = Path.Combine(CatalogPath, GetExeConfigValue("Catalog-SubPathDatabase", "Database"));

            // AEC with hidden location
            m_AECPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathAEC", "AEC"), PathFlags.ReadOnly, null, PathLocation.HiddenPath);

            // Catalog
            IOManager.IORegistry[CyFileType.Object].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathObjects", "Objects"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogObjects"), PathLocation.Catalog);
            // The same Objects folder is registered for CyFileType.Object and for each entry of
            // ObjectFileTypes, with catalog location and the strCatalogObjects display name. The
            // texture and material groups below follow the same pairing with their own arrays.
            foreach (CyFileType objectFileType in ObjectFileTypes)
                IOManager.IORegistry[objectFileType].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathObjects", "Objects"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogObjects"), PathLocation.Catalog);
            // the catalog's objects are its meshes and scenes (.cyg), found under these types too
            foreach (CyFileType meshFileType in new[] { CyFileType.Mesh, CyFileType.TriangularGrid, CyFileType.Geometry, CyFileType.Sweep, CyFileType.DirectX, CyFileType.CyFile, CyFileType.Model3D })
                IOManager.IORegistry[meshFileType].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathObjects", "Objects"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogObjects"), PathLocation.Catalog);
            IOManager.IORegistry[CyFileType.Mesh_3D].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathObjects", "Objects"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogObjects"), PathLocation.Catalog);
            IOManager.IORegistry[CyFileType.Scene].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathObjects", "Objects"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogObjects"), PathLocation.Catalog);
            // Textures are registered under Image, under each ImageFileTypes entry and, further
            // down, under Texture, all pointing to the same Catalog-SubPathTextures folder.
            IOManager.IORegistry[CyFileType.Image].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathTextures", "Textures"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogTextures"), PathLocation.Catalog);
            foreach (CyFileType imageFileType in ImageFileTypes)
                IOManager.IORegistry[imageFileType].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathTextures", "Textures"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogTextures"), PathLocation.Catalog);
            IOManager.IORegistry[CyFileType.Material].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathMaterials", "Materials"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogMaterials"), PathLocation.Catalog);
            foreach (CyFileType materialFileType in MaterialFileTypes)
                IOManager.IORegistry[materialFileType].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathMaterials", "Materials"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogMaterials"), PathLocation.Catalog);
            // Projects, patterns and report templates are registered with UserDefinedPath location
            // and no display name, unlike the catalog entries, which carry a resource name.
            IOManager.IORegistry[CyFileType.Document].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathProjects", "Projects"), PathFlags.ReadOnly, null, PathLocation.UserDefinedPath);
            foreach (CyFileType projectFileType in new[] { CyFileType.Project, CyFileType.DAT })
                IOManager.IORegistry[projectFileType].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathProjects", "Projects"), PathFlags.ReadOnly, null, PathLocation.UserDefinedPath);
            IOManager.IORegistry[CyFileType.Graphics2D].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathGraphics2D", "Graphics2D"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogGraphics2D"), PathLocation.Catalog);
            IOManager.IORegistry[CyFileType.ObjectGroups].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathAECObjectGroups", "ObjectGroups"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogObjectGroups"), PathLocation.Catalog); 
            // the window hands the catalog its textures and object groups folders from these registers
            IOManager.IORegistry[CyFileType.Texture].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathTextures", "Textures"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogTextures"), PathLocation.Catalog);
            IOManager.IORegistry[CyFileType.CyObjectGroupFile].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathAECObjectGroups", "ObjectGroups"), PathFlags.ReadOnly, ResourceHelper.GetString("strCatalogObjectGroups"), PathLocation.Catalog);
            IOManager.IORegistry[CyFileType.Pattern].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathPatterns", "Patterns"), PathFlags.ReadOnly, null, PathLocation.UserDefinedPath);
            IOManager.IORegistry[CyFileType.ReportTemplate].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathReportTemplates", "Templates"), PathFlags.ReadOnly, null, PathLocation.UserDefinedPath);
            // the report writers and their settings look for the templates in the report register's first default path
            IOManager.IORegistry[CyFileType.Report].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathReportTemplates", "Templates"), PathFlags.ReadOnly, null, PathLocation.UserDefinedPath);

            // Backgrounds and normal maps are registered on file type categories rather than on
            // single file types.
            IOManager.IOCategories[FileTypeCategoryType.Backgrounds].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathBackgrounds", "Backgrounds"), PathFlags.ReadOnly, null, PathLocation.UserDefinedPath);
            IOManager.IOCategories[FileTypeCategoryType.NormalMaps].DefaultPaths.AddSplittedPath(CatalogPath, GetExeConfigValue("Catalog-SubPathNormalMaps", "NormalMaps"), PathFlags.ReadOnly, null, PathLocation.UserDefinedPath);

            // Runs after all catalog registrations, so the first AEC path is added to the object
            // types after their catalog Objects folder; this is skipped when the AEC sub path
            // produced no entry.
            if (m_AECPaths.Count > 0)
            {
                // Exception: The first AEC will be the first search path for objects.
                IOManager.IORegistry[CyFileType.Object].DefaultPaths.Add(m_AECPaths[0]);
                foreach (CyFileType objectFileType in ObjectFileTypes)
                    IOManager.IORegistry[objectFileType].DefaultPaths.Add(m_AECPaths[0]);
            }
            // Appending database paths
            IOManager.IORegistry[CyFileType.Object].DefaultPaths.AddPath(DatabasePath, PathFlags.ReadOnly, null, PathLocation.HiddenPath);
            // The database folder is added for objects, images and materials after the catalog and
            // AEC entries; the types registered separately, such as Texture, Scene and Mesh, do
            // not get it.
            foreach (CyFileType objectFileType in ObjectFileTypes)
                IOManager.IORegistry[objectFileType].DefaultPaths.AddPath(DatabasePath, PathFlags.ReadOnly, null, PathLocation.HiddenPath);
            IOManager.IORegistry[CyFileType.Image].DefaultPaths.AddPath(DatabasePath, PathFlags.ReadOnly, null, PathLocation.HiddenPath);
            foreach (CyFileType imageFileType in ImageFileTypes)
                IOManager.IORegistry[imageFileType].DefaultPaths.AddPath(DatabasePath, PathFlags.ReadOnly, null, PathLocation.HiddenPath);
            IOManager.IORegistry[CyFileType.Material].DefaultPaths.AddPath(DatabasePath, PathFlags.ReadOnly, null, PathLocation.HiddenPath);
            foreach (CyFileType materialFileType in MaterialFileTypes)
                IOManager.IORegistry[materialFileType].DefaultPaths.AddPath(DatabasePath, PathFlags.ReadOnly, null, PathLocation.HiddenPath);

            // Local user location
            // My files
            string localPath = GetLocalStoragePath(CyConfigStorageType.LocalUserAppData, true);
            // These local folders use LocalUserAppData whatever storage type is configured, that
            // is the Personal folder plus the config sub path. InitUserPaths uses the configured
            // type instead, so the two roots differ when ConfigStorageType selects another store.
            IOManager.IORegistry[CyFileType.Object].DefaultPaths.AddPath(Path.Combine(localPath, GetExeConfigValue("Catalog-SubPathObjects", "Objects")), PathFlags.ReadOnly, ResourceHelper.GetString("strMyObjects"), PathLocation.LocalUserPath);
            foreach (CyFileType objectFileType in ObjectFileTypes)
                IOManager.IORegistry[objectFileType].DefaultPaths.AddPath(Path.Combine(localPath, GetExeConfigValue("Catalog-SubPathObjects", "Objects")), PathFlags.ReadOnly, ResourceHelper.GetString("strMyObjects"), PathLocation.LocalUserPath);
            IOManager.IORegistry[CyFileType.Material].DefaultPaths.AddPath(Path.Combine(localPath, GetExeConfigValue("Catalog-SubPathMaterials", "Materials")), PathFlags.ReadOnly, ResourceHelper.GetString("strMyMaterials"), PathLocation.LocalUserPath);
            foreach (CyFileType materialFileType in MaterialFileTypes)
                IOManager.IORegistry[materialFileType].DefaultPaths.AddPath(Path.Combine(localPath, GetExeConfigValue("Catalog-SubPathMaterials", "Materials")), PathFlags.ReadOnly, ResourceHelper.GetString("strMyMaterials"), PathLocation.LocalUserPath);
            IOManager.IORegistry[CyFileType.Graphics2D].DefaultPaths.AddPath(Path.Combine(localPath, GetExeConfigValue("Catalog-SubPathGraphics2D", "Graphics2D")), PathFlags.ReadOnly, ResourceHelper.GetString("strMyGraphics2D"), PathLocation.LocalUserPath);
            IOManager.IORegistry[CyFileType.ObjectGroups].DefaultPaths.AddPath(Path.Combine(localPath, GetExeConfigValue("Catalog-SubPathAECObjectGroups", "ObjectGroups")), PathFlags.ReadOnly, ResourceHelper.GetString("strMyObjectGroups"), PathLocation.LocalUserPath);
            #endregion

            // Runs last, after the folders above, to set each register's user folder and create
            // the folders that are missing.
            InitUserPaths();
        }

        /// <summary>
        /// Gets a configuration value or default if not found.
        /// </summary>
        public static string GetExeConfigValue(string key, string defaultValue)
        {
            // An empty value counts as missing: Catalog-SubPathObjects set to an empty string
            // still yields Objects.
            string result = ConfigurationManager.AppSettings[key];
            if (string.IsNullOrEmpty(result))
                result = defaultValue;
            return result;
        }

        /// <summary>
        /// Determines a configuration category is embedded into a configuration folder or not.
        /// </summary>
        public static bool IsEmbeddedCategory(CyConfigCategory configCategory, object dataObject)
        {
            // A null category is never treated as embedded.
            if (configCategory == null)
                return false;

            // dataObject must not be null, because GetType is called on it directly.
            Type type = dataObject.GetType();
            // This is a prefix test against both the short and the full type name, so an object of
            // type Wall also matches a category named WallOpening and returns false.
            if (configCategory.ItemName.StartsWith(type.Name) || configCategory.ItemName.StartsWith(type.FullName))
                return false;

            return true;
        }

        /// <summary>
        /// Gets the corresponding configuration categories for a specific object.
        /// </summary>
        public static CyConfigCategory CreateSubCategory(CyConfigCategory configCategory, object dataObject)
        {
            // Minus one selects the name without an index prefix.
            return CreateSubCategory(configCategory, dataObject, -1);
        }

        /// <summary>
        /// Gets the corresponding configuration category for a specific object.
        /// </summary>
        public static CyConfigCategory CreateSubCategory(CyConfigCategory configCategory, object dataObject, int prefixIndex)
        {
            // A null object yields null rather than a category.
            if (dataObject == null)
                return null;

            // With an index, the name is the index, the separator and the short type name, for
            // example 2, the separator and Wall; a negative index uses the type name alone. The
            // true argument is the form used where a category must exist.
            if (prefixIndex >= 0)
                return configCategory.Categories[String.Format("{0}{1}{2}", prefixIndex, CyConfig.DefaultPrefixIndexSeparator, dataObject.GetType().Name), true];
            else
                return configCategory.Categories[dataObject.GetType().Name, true];
        }

        /// <summary>
        /// Gets the name of the formerly user data category.
        /// </summary>
        public static string GetCategoryName(CyConfigCategoryType type, object dataObject)
        {
            // Passes no object type, so dialog-style categories get DefaultDialogData, the path
            // separator and the data type's full name.
            return GetCategoryName(type, null, 0, dataObject.GetType());
        }

        /// <summary>
        /// Gets the name of the formerly user data category.
        /// </summary>
        public static string GetCategoryName(CyConfigCategoryType type, Type objectType, int objectSubType, object dataObject)
        {
            // The data object only supplies its runtime type; a null object throws.
            return GetCategoryName(type, objectType, objectSubType, dataObject.GetType());
        }

        /// <summary>
        /// Gets the name of the formerly user data category.
        /// </summary>
        /// <param name="type">The category type.</param>
        /// <param name="objectType">An arbitrary object type.</param>
        /// <param name="objectSubType">An arbitrary object subtype.</param>
        /// <param name="dataObjectType">An arbitrary object type.</param>
        public static string GetCategoryName(CyConfigCategoryType type, Type objectType, int objectSubType, Type dataObjectType)
        {
            // For the dialog-style group, objectType Ns.Wall, sub type 3 and data type Ns.Settings
            // give DefaultDialogData, separator, Ns.Wall, the type and sub type separator, 3,
            // separator, Ns.Settings. Without objectType, only the data type's full name follows
            // DefaultDialogData.
            switch (type)
            {
                case CyConfigCategoryType.DefaultDialogData:
                case CyConfigCategoryType.Dialog: case CyConfigCategoryType.DefaultDialogValues: case CyConfigCategoryType.Properties:
                case CyConfigCategoryType.storyElementPropertiesDefaults: case CyConfigCategoryType.AEC: case CyConfigCategoryType.User:
                case CyConfigCategoryType.UserConfig: case CyConfigCategoryType.SolarPlants: case CyConfigCategoryType.SettingType:
                case CyConfigCategoryType.LIST_PROTOTYPE: case CyConfigCategoryType.InAppType:
                case CyConfigCategoryType.ObjectConvert: case CyConfigCategoryType.GlobalPlugInSettings:
                    if (objectType == null)
                    {
                        return string.Format("DefaultDialogData{0}{1}", CyConfig.DefaultPathSeparator, dataObjectType.FullName);
                    }
                    else
                    {
                        return string.Format("DefaultDialogData{0}{1}{2}{3}{4}{5}", CyConfig.DefaultPathSeparator, objectType.FullName, CyConfig.DefaultTypeSubTypeSeparator, objectSubType, CyConfig.DefaultPathSeparator, dataObjectType.FullName);
                    }
                case CyConfigCategoryType.DefaultData:
                    // DefaultData uses short type names and prefers objectType; with both types
                    // null it returns null.
                    if (objectType != null)
                        return string.Format("DefaultData{0}{1}", CyConfig.DefaultPathSeparator, objectType.Name);
                    else if (dataObjectType != null)
                        return string.Format("DefaultData{0}{1}", CyConfig.DefaultPathSeparator, dataObjectType.Name);
                    else
                        return null;
                case CyConfigCategoryType.PlugIn:
                    // Plug-in categories use the data type's short name under PlugIns.
                    return string.Format("PlugIns{0}{1}", CyConfig.DefaultPathSeparator, dataObjectType.Name);
                default:
                    // Any other category type uses the object type's full name; called with a data
                    // object only (GetCategoryName(type, dataObject)), its type names the category.
                    return (objectType ?? dataObjectType).FullName; // default case
            }
        }

        /// <summary>
        /// Gets the local storage type from the configuration or the appropriate path.
        /// </summary>
        public static string GetLocalStoragePath(bool useConfigSubPath)
        {
            // Uses the storage type read from ConfigStorageType, which is LocalUserAppData when
            // the setting is absent.
            return GetLocalStoragePath(m_StorageType, useConfigSubPath);
        }

        /// <summary>
        /// Gets the local storage type from the configuration or the appropriate path.
        /// </summary>
        /// <param name="useConfigSubPath">True to use config sub path. It is relevant if local files storage is preferred and the application is on a removable drive.</param>
        public static string GetLocalStoragePath(CyConfigStorageType localStorageType, bool useConfigSubPath)
        {
            string path = String.Empty;

            // For example, AllUsersAppData with ConfigSubPath unset gives the common documents
            // folder plus CyConfig.DefaultSubPath.
            switch (localStorageType)
            {
                case CyConfigStorageType.LocalUserAppData:
                case CyConfigStorageType.AddOnOption:
                    path = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                    break;
                case CyConfigStorageType.AllUsersAppData:
                    StringBuilder commonDocumentsPath = new StringBuilder();
                    // SHGetFolderPath returns zero on success; any other result falls back to the
                    // user's Personal folder.
                    if ((int)Shell32Api.SHGetFolderPath(IntPtr.Zero, Shell32Api.CSIDL.CSIDL_COMMON_DOCUMENTS, IntPtr.Zero, 0, commonDocumentsPath) == 0)
                    {
                        path = commonDocumentsPath.ToString();
                    }
                    else
                    {
                        path = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                    }

                    try
                    {
                        // Determining FileIOPermission
                        PermissionSet ps = new PermissionSet(PermissionState.None);
                        // Write permission for the chosen folder is checked against the
                        // AppDomain's permission set. When it is not granted, or the check itself
                        // throws, GetStoragePathManually replaces the path.
                        FileIOPermission writePermission = new FileIOPermission(FileIOPermissionAccess.Write, path);
                        ps.AddPermission(writePermission);
                        if (!ps.IsSubsetOf(AppDomain.CurrentDomain.PermissionSet))
                            path = GetStoragePathManually(path);
                    }
                    catch
                    {
                        // don't care about missing permissions.
                        path = GetStoragePathManually(path);
                    }
                    break;
                case CyConfigStorageType.TempPath:
                    path = Path.GetTempPath();
                    break;
                case CyConfigStorageType.AppPath:
                case CyConfigStorageType.Resource:
                    path = Application.StartupPath;
                    break;
            }

            // Storage types without a case above leave the path empty, and it falls back to the
            // temp folder.
            if (path.Length == 0)
                path = Path.GetTempPath();

            if (useConfigSubPath)
            {
                // An unset or empty ConfigSubPath falls back to CyConfig.DefaultSubPath.
                string configSubPath = ConfigurationManager.AppSettings["ConfigSubPath"];
                if (configSubPath == null || configSubPath.Length == 0)
                    configSubPath = CyConfig.DefaultSubPath;
                path = Path.Combine(path, configSubPath);
            }

            return path;
        }

        /// <summary>
        /// Gets the correct path by looking after the subfolder manually.
        /// </summary>
        public static string GetStoragePathManually(string oldPath)
        {
            try
            {
                // Builds Users, the user name and Documents on the system drive's root; a system
                // folder on C: gives C:\Users\name\Documents.
                string path = Path.Combine(Path.GetPathRoot(Environment.SystemDirectory) + "Users", Environment.UserName);
                path = Path.Combine(path, "Documents");
                // Used only when that folder exists; otherwise, and after a logged exception, the
                // path passed in is returned unchanged.
                if (Directory.Exists(path))
                    return path;
            }
            catch (Exception ex)
            {
                Logging.Log("GlobalConfig.GetStoragePathManually", ex.Message);
                return oldPath;
            }

            return oldPath;
        }
  
        /// <summary>
        /// Determines if a file item path is excluded from a common file dialog or not.
        /// </summary>
        public static bool PathIsExcluded(string folderItemPath)
        {
            // Returns false for every path, so no item is excluded.
            return false;
        }

        /// <summary>
        /// Initializes the licenses path.
        /// </summary>
        public static void InitLicensesPath()
        {
            // Uses the configured storage type plus the config sub path; LicensesPath stays null
            // until this method runs.
            string appFilesDir = GetLocalStoragePath(true);

            string licenseFiles = ConfigurationManager.AppSettings["User-LicensesPath"];
            if (string.IsNullOrEmpty(licenseFiles))
                licenseFiles = "Licenses";
            m_LicensesPath = Path.Combine(appFilesDir, licenseFiles);
            // Directory.CreateDirectory also creates any missing parent folders.
            if (!Directory.Exists(m_LicensesPath))
                Directory.CreateDirectory(m_LicensesPath);
        }
        #endregion

        #region Initialization
        private static void ReadStorageTypeSetting()
        {
            // Configuration storage type
            string configStorageType = ConfigurationManager.AppSettings["ConfigStorageType"];
            // Same parse as in ReadExeConfigFile, so both produce the same storage type for the
            // same setting.
            if (!string.IsNullOrEmpty(configStorageType))
                m_StorageType = (CyConfigStorageType)int.Parse(configStorageType);
        }

        /// <summary>
        /// Initializes the unit system.
        /// </summary>
        private static void InitializeUnits()
        {
            // m_Units is indexed by each enum value cast to int. This requires the UnitType values
            // to run from zero to the value count minus one; a larger value throws
            // IndexOutOfRangeException.
            Array unitValues = Enum.GetValues(typeof(UnitType));
            m_Units = new Unit[unitValues.Length];

            // Adding default data. Must always have a description.
            CyConfig cfg = null;
            try
            {
                // The unit file is taken from the culture folder when present; otherwise it is
                // created by name with AppPath storage.
                string path = Path.Combine(AppCulturePath, ResourceHelper.GetString("strUnitConfigName") + CyConfig.DefaultConfigExtension);
                if (File.Exists(path))
                {
                    cfg = new CyConfig(path);
                }
                else
                {
                    cfg = new CyConfig(ResourceHelper.GetString("strUnitConfigName"), false, CyConfigStorageType.AppPath);
                }
            }
            catch (Exception ex)
            {
                // A failure is logged and leaves cfg null, so only the built-in descriptions below
                // are used.
                Logging.Log(null, "InitializeUnits", ex.ToString(), LoggingType.ExceptionCaught);
            }

            // If the unit configuration could not be created, m_Units stays filled with null; the
            // loop below then creates each unit with its built-in description.
            if (cfg != null)
            {
                foreach (UnitType unitType in unitValues)
                {
                    m_Units[(int)unitType] = new Unit(unitType);

                    // Searching in the config
                    m_Units[(int)unitType].ReadDescriptions(cfg);
                }
            }

            // Built-in descriptions are added only to units that still have none after the config
            // step. A single description read from the file therefore replaces all built-in ones
            // for that unit.
            foreach (UnitType unitType in unitValues)
            {
                if (m_Units[(int)unitType] == null)
                    m_Units[(int)unitType] = new Unit(unitType);
                if (m_Units[(int)unitType].Descriptions.Count == 0)
                {
                    UnitDescription desc = null;

                    switch (unitType)
                    {
                        case UnitType.Angle:
                        case UnitType.AngleInDegree:
                        case UnitType.Degree:
                        case UnitType.Pitch:
                        case UnitType.Radian:
                        case UnitType.angle:
                        case UnitType.vt_Angle:
                            // Each built-in description has id 0 and, except for Stress, factor 1,
                            // so values are shown in the stored unit unless a case adds a second
                            // description.
                            desc = new UnitDescription(0, "Radians", "arc", 1d, 4);
                            break;
                        case UnitType.Common:
                        case UnitType.None:
                        case UnitType.Integer:
                        case UnitType.Nothing:
                            desc = new UnitDescription(0, "None", "-", 1d, 0);
                            break;
                        case UnitType.Length:
                        case UnitType.Metric:
                        case UnitType.WORLD_UNIT_LENGTH:
                        case UnitType.utLength:
                        case UnitType.Measure:
                        case UnitType.Distance:
                        case UnitType.DialogDistance:
                        case UnitType.ModelDistance:
                        case UnitType.Height:
                        case UnitType.SpaceUnit:
                        case UnitType.Measurement:
                        case UnitType.LengthValue:
                        case UnitType.LENGTH:
                        case UnitType.length:
                        case UnitType.CyDistance:
                        case UnitType.Size:
                        case UnitType.MeasurementInDefaultUnit:
                        case UnitType.Length1:
                        case UnitType.Linear:
                        case UnitType.Meter:
                        case UnitType.MetricLength:
                        case UnitType.NumericValueTypeLength:
                        case UnitType.UnsignedDistance:
                        case UnitType.WallLength:
                        case UnitType.WorldLength:
                        case UnitType.vt_Distance:
                        case UnitType.wuUnit_m:
                        case UnitType.DistanceSigned:
                            desc = new UnitDescription(0, "Meter", "m", 1d, 3);
                            break;
                        case UnitType.MilliMeter:
                        case UnitType.MillimeterValue:
                            // lengths in metres, presented in millimetres
                            m_Units[(int)unitType].Descriptions.Add(new UnitDescription(1, "Millimeter", "mm", 1000d, 1));
                            // Description 1 is added before description 0 and chosen for
                            // presentation; with factor 1000, a stored 0.25 m is shown as 250 mm.
                            m_Units[(int)unitType].SetPresentationDescription((byte)1);
                            desc = new UnitDescription(0, "Meter", "m", 1d, 3);
                            break;
                        case UnitType.Percentage:
                        case UnitType.Percent:
                            desc = new UnitDescription(0, "None", "-", 1d, 3);
                            break;
                        case UnitType.Density:
                            desc = new UnitDescription(0, "kg/m³", "kg/m³", 1d, 3);
                            break;
                        case UnitType.WeightDensity:
                            desc = new UnitDescription(0, "kN/m³", "kN/m³", 1d, 2);
                            break;
                        case UnitType.ThermalConductivity:
                            desc = new UnitDescription(0, "W/(m·K)", "W/(m·K)", 1d, 3);
                            break;
                        case UnitType.ThermalCapacity:
                        case UnitType.SpecificHeat:
                            desc = new UnitDescription(0, "J/(kg·K)", "J/(kg·K)", 1d, 2);
                            break;
                        case UnitType.Stress:
                            desc = new UnitDescription(0, "KN/m²", "KN/m²", 1000d, 2);
                            break;
                        case UnitType.Decimal2Places:
                            desc = new UnitDescription(0, "None", "-", 1d, 2);
                            break;
                        case UnitType.Ratio:
                        case UnitType.Double:
                        case UnitType.dbl:
                        case UnitType.Decimal:
                        case UnitType.Real:
                        case UnitType.RealNumber:
                        case UnitType.PositiveDouble:
                        case UnitType.PositiveRealNumber:
                        case UnitType.PositiveNumber:
                        case UnitType.PositiveValue:
                        case UnitType.Positive:
                        case UnitType.NonNegative:
                        case UnitType.Float:
                        case UnitType.Floating:
                        case UnitType.FloatingPort:
                        case UnitType.Numeric:
                        case UnitType.Value:
                        case UnitType.Absolute:
                        case UnitType.Factor:
                        case UnitType.CyNumericValueType_Double:
                            desc = new UnitDescription(0, "None", "-", 1d, 3);
                            break;
                        case UnitType.Area:
                        case UnitType.Surface:
                        case UnitType.RoomArea:
                        case UnitType.WORLD_UNIT_AREA:
                        case UnitType.utAreaOrDimension:
                        case UnitType.eUTSize2:
                        case UnitType.AreaUnits:
                        case UnitType.wuUnit_m2:
                        case UnitType.DistanceSquared:
                            desc = new UnitDescription(0, "SquareMeter", "m²", 1d, 2);
                            break;
                        case UnitType.Volume:
                        case UnitType.WORLD_UNIT_VOLUME:
                        case UnitType.utVolume:
                        case UnitType.eUTSize3:
                        case UnitType.VolumeUnits:
                            desc = new UnitDescription(0, "CubicMeter", "m³", 1d, 2);
                            break;
                        case UnitType.Power:
                        case UnitType.CyPower:
                            desc = new UnitDescription(0, "Watt", "W", 1d, 2);
                            break;
                        case UnitType.PeakPower:
                            desc = new UnitDescription(0, "Watt", "Wp", 1d, 2);
                            break;
                        case UnitType.Currency:
                        case UnitType.CurrencyValue:
                            desc = new UnitDescription(0, "Euro", "€", 1d, 2);
                            break;
                        case UnitType.Energy:
                            desc = new UnitDescription(0, "WattHour", "Wh", 1d, 2);
                            break;
                        case UnitType.KWhPerKWp:
                            // yields in Wh/kWp (the solar result's scale: 1100000 is 1100 kWh/kWp), presented in kWh/kWp
                            m_Units[(int)unitType].Descriptions.Add(new UnitDescription(1, "kWh/kWp", "kWh/kWp", 0.001d, 0));
                            m_Units[(int)unitType].SetPresentationDescription((byte)1);
                            desc = new UnitDescription(0, "Wh/kWp", "Wh/kWp", 1d, 0);
                            break;
                        case UnitType.Unknown:
                        // Unknown and every value without its own case get an Unknown description,
                        // so every unit ends with at least one description.
                        default:
                            desc = new UnitDescription((byte)0, "Unknown", "-", 1d, 0);
                            break;
                    }
                    // Added after any id-1 description that the switch has already added.
                    m_Units[(int)unitType].Descriptions.Add(desc);
                }
            }
        }

        /// <summary>
        /// Initializes the user path settings.
        /// </summary>
        private static void InitUserPaths()
        {
            #region Adding Default Paths
            // All user folders are relative to the configured storage folder plus the config sub
            // path.
            string appFilesDir = GetLocalStoragePath(true);

            // Projects
            string documentPath = ConfigurationManager.AppSettings["User-ProjectsPath"];
            if (string.IsNullOrEmpty(documentPath))
                documentPath = ResourceHelper.GetString("strDefaultProjectsPath");
            // Each folder comes from its User- setting or, when that is unset or empty, from a
            // default name in the resources.
            IOManager.IORegistry[CyFileType.Document].DefaultPaths.UserPath = Path.Combine(appFilesDir, documentPath);
            // the thermal bridge calculation names its details in the user's projects folder of cyFile
            IOManager.IORegistry[CyFileType.cyFile].DefaultPaths.UserPath = Path.Combine(appFilesDir, documentPath);

            // Objects
            string objectsPath = ConfigurationManager.AppSettings["User-ObjectsPath"];
            if (string.IsNullOrEmpty(objectsPath))
                objectsPath = ResourceHelper.GetString("strDefaultObjectsPath");
            IOManager.IORegistry[CyFileType.Object].DefaultPaths.UserPath = Path.Combine(appFilesDir, objectsPath);
            foreach (CyFileType objectFileType in ObjectFileTypes)
                IOManager.IORegistry[objectFileType].DefaultPaths.UserPath = Path.Combine(appFilesDir, objectsPath);
            // the object converter's browser shows the user's objects folder of the scene register
            IOManager.IORegistry[CyFileType.Scene].DefaultPaths.UserPath = Path.Combine(appFilesDir, objectsPath);

            // Textures
            string texturePath = ConfigurationManager.AppSettings["User-ImagesPath"];
            if (string.IsNullOrEmpty(texturePath))
                texturePath = ResourceHelper.GetString("strDefaultImagesPath");
            IOManager.IORegistry[CyFileType.Image].DefaultPaths.UserPath = Path.Combine(appFilesDir, texturePath);
            foreach (CyFileType imageFileType in ImageFileTypes)
                IOManager.IORegistry[imageFileType].DefaultPaths.UserPath = Path.Combine(appFilesDir, texturePath);

            // Materials
            string materialsPath = ConfigurationManager.AppSettings["User-MaterialsPath"];
            if (string.IsNullOrEmpty(materialsPath))
                materialsPath = ResourceHelper.GetString("strDefaultMaterialsPath");
            IOManager.IORegistry[CyFileType.Material].DefaultPaths.UserPath = Path.Combine(appFilesDir, materialsPath);
            foreach (CyFileType materialFileType in MaterialFileTypes)
                IOManager.IORegistry[materialFileType].DefaultPaths.UserPath = Path.Combine(appFilesDir, materialsPath);

            // Symbols
            string symbolsPath = ConfigurationManager.AppSettings["User-SymbolsPath"];
            if (string.IsNullOrEmpty(symbolsPath))
                symbolsPath = ResourceHelper.GetString("strDefaultSymbolsPath");
            IOManager.IORegistry[CyFileType.Graphics2D].DefaultPaths.UserPath = Path.Combine(appFilesDir, symbolsPath);

            // Videos
            string videosPath = ConfigurationManager.AppSettings["User-VideosPath"];
            if (string.IsNullOrEmpty(videosPath))
                videosPath = ResourceHelper.GetString("strDefaultVideosPath");
            IOManager.IORegistry[CyFileType.Video].DefaultPaths.UserPath = Path.Combine(appFilesDir, videosPath);

            // Building object categories
            string aecObjectGroupsPath = ConfigurationManager.AppSettings["ObjectGroupsPath"];
            if (string.IsNullOrEmpty(aecObjectGroupsPath))
                aecObjectGroupsPath = Strings.strDefaultObjectGroupsPath;
            IOManager.IORegistry[CyFileType.ObjectGroups].DefaultPaths.UserPath = Path.Combine(appFilesDir, aecObjectGroupsPath);

            // Ensure file type directories
            foreach (var cyFileType in Enum.GetValues(typeof(CyFileType)))
            {
                // Every file type is visited. Missing registers and registers without a path list
                // are skipped, and only non-empty user paths are created.
                IORegister fileTypeRegister = IOManager.IORegistry[(CyFileType)cyFileType];
                if (fileTypeRegister == null || fileTypeRegister.DefaultPaths == null)
                    continue;
                string path = fileTypeRegister.DefaultPaths.UserPath;
                if (!string.IsNullOrEmpty(path) && !Directory.Exists(path))
                    Directory.CreateDirectory(path);
            }



            // Backgrounds
            string texturesPath = ConfigurationManager.AppSettings["User-BackgroundsPath"];
            if (string.IsNullOrEmpty(texturesPath))
                texturesPath = ResourceHelper.GetString("strDefaultBackgroundsPath");
            // Backgrounds and normal maps are set after the register loop, so the category loop
            // below creates their folders.
            IOManager.IOCategories[FileTypeCategoryType.Backgrounds].DefaultPaths.UserPath = Path.Combine(appFilesDir, texturesPath);

            // NormalMaps
            string normalMapsPath = ConfigurationManager.AppSettings["User-NormalMapsPath"];
            if (string.IsNullOrEmpty(normalMapsPath))
                normalMapsPath = ResourceHelper.GetString("strDefaultNormalMapsPath");
            IOManager.IOCategories[FileTypeCategoryType.NormalMaps].DefaultPaths.UserPath = Path.Combine(appFilesDir, normalMapsPath);

            // Ensure image directories
            foreach (IFileTypeCategory fileTypeCategory in IOManager.IOCategories)
            {
                if (fileTypeCategory == null || fileTypeCategory.DefaultPaths == null)
                    continue;
                string path = fileTypeCategory.DefaultPaths.UserPath;
                if (!string.IsNullOrEmpty(path) && !Directory.Exists(path))
                    Directory.CreateDirectory(path);
            }

            // Updates
            string updatePath = ConfigurationManager.AppSettings["User-UpdatePath"];
            if (string.IsNullOrEmpty(updatePath))
                updatePath = "Update";
            // Created like the other folders, so UpdatePath names an existing folder once
            // ReadExeConfigFile has returned.
            m_UpdatePath = Path.Combine(appFilesDir, updatePath);
            if (!Directory.Exists(m_UpdatePath))
                Directory.CreateDirectory(m_UpdatePath);
            #endregion
        }
        #endregion
    }
}
