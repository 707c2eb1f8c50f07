using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Resources;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;

namespace Brivelin.CyAEC.Materials
{
    /// <summary>
    /// The AEC material database keeps track of all available materials.
    /// The materials are stored in categories.
    /// </summary>
    public class AECMaterialDatabase
    {
        /// <summary>
        /// The root category
        /// </summary>
        private readonly AECMaterialCategory rootCategory;

        /// <summary>
        /// Prefix that marks user materials and user categories.
        /// </summary>
        public const string USER_PREFIX = "#UserPre##";

        /// <summary>
        /// For each category name we keep track of the index of the material
        /// that should be applied to that category.
        /// </summary>
        private readonly SortedList defaultMaterials = new SortedList();

        /// <summary>
        /// Constructor
        /// </summary>
        public AECMaterialDatabase()
        {
            rootCategory = new AECMaterialCategory(ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialDatabaseRoot));
        }

        /// <summary>
        /// The invalid characters for the material database.
        /// </summary>
        public static readonly char[] InvalidCharacters = new char[] { '\\' };

        /// <summary>
        /// Return the root category
        /// </summary>
        /// <value>The root category.</value>
        public AECMaterialCategory Root
        {
            get
            {
                return rootCategory;
            }
        }

        /// <summary>
        /// Reads the default names from the configuration file
        /// </summary>
        public void ReadDefaults()
        {
            CyConfig config = null;
            try
            {
                string configFile = Path.Combine(GlobalConfig.AppCulturePath, ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialDefaultCategory) + CyConfig.DefaultConfigExtension);
                if (File.Exists(configFile))
                {
                    config = new CyConfig(configFile);
                }
                else
                {
                    CyConfigStorageType storageType = CyConfigStorageType.DotProperties;
                    config = new CyConfig(ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialDefaultCategory), false, storageType);
                }
            }
            catch (System.Exception e)
            {
                Logging.Log(this,
                    ResourceHelper.GetString(CyAEC.Resources.Strings.strErrorReadDefaultMaterial), e, LoggingType.Warning);
            }

            // If the file could not be loaded, the previous defaults are kept, because the clear
            // below is skipped.
            if (config == null || config.Categories.Count < 1)
                return;

            defaultMaterials.Clear();
            // Only the first category is used, and only multi-line string options count. A
            // repeated item name makes SortedList.Add throw. That exception is outside the try
            // above.
            foreach (CyConfigOption option in config.Categories[0].Options)
            {
                if (option.ValueType == CyConfigValueType.MultiLineString)
                {
                    // Option values should not be null but might be
                    if (option.Value != null)
                    {
                        defaultMaterials.Add(option.ItemName, option.Value);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the full material name of the default material
        /// for the category key given.
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public string GetDefaultMaterialName(string key)
        {
            // An unknown key yields null rather than an exception.
            return defaultMaterials[key] as string;
        }

        /// <summary>
        /// Reads the database from the user and default configuration files.
        /// </summary>
        public void ReadDatabase()
        {
            CyConfig configDefault = null;
            try
            {
                string configFileDefault = Path.Combine(GlobalConfig.AppCulturePath, ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialConfigDefaultFile) + CyConfig.DefaultConfigExtension);
                if (File.Exists(configFileDefault))
                {
                    configDefault = new CyConfig(configFileDefault);
                }
                else
                {
                    CyConfigStorageType storageType = CyConfigStorageType.DotProperties;
                    configDefault = new CyConfig(ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialConfigDefaultFile), false, storageType);
                }
            }
            catch (System.Exception e)
            {
                Logging.Log(this, "Exception: ", e, LoggingType.Warning);
            }

            CyConfig configUser = null;
            try
            {
                //Also read in the user configuration
                string configFile = string.Empty;
                if (!string.IsNullOrEmpty(GlobalConfig.UserMaterialPath))
                {
                    if (!Directory.Exists(GlobalConfig.UserMaterialPath))
                    {
                        MessageBox.Show(String.Format("The Revit Material User Path assigned in Brivelin Options \r\nis an invalid folder path. Please correct through the Brivelin Options.\r\nFolder:{0}\r\n", GlobalConfig.UserMaterialPath));
                    }
                    else
                    {
                        configFile = Path.Combine(GlobalConfig.UserMaterialPath, ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialConfigUserFile) + CyConfig.DefaultConfigExtension);
                    }
                }
                // When the user path is unset or invalid, configFile stays empty and File.Exists
                // returns false. The fallback below then builds the user config by name.
                if (File.Exists(configFile))
                {
                    configUser = new CyConfig(configFile);
                }
                else
                {
                    configUser = new CyConfig(ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialConfigUserFile), true);
                }

                // A user file with no categories still gets one empty user category. That category
                // has no options, so it is read in as a subcategory, and the root always gets the
                // user branch as its first child.
                if (configUser.Categories.Count < 1)
                {
                    CyConfigCategory category = new CyConfigCategory(ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialUserCategory), "User defined materials");
                    configUser.Categories.Add(category);
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, "Exception: ", e, LoggingType.Warning);
            }

            // The tree is rebuilt from scratch on every read, so reading twice does not duplicate
            // categories. The user categories must go in first (see below).
            rootCategory.Children.Clear();
            rootCategory.Materials.Clear();
            if (configUser != null)
            {
                // Add the user material to the root of the tree
                if (configUser.Categories.Count > 0)
                {
                    ReadDatabase(configUser.Categories, rootCategory, true);
                    // Also mark this category as containing
                    // user materials so that we can save this in a special file
                    ReadDatabase(rootCategory.Children[0], true);
                }
            }
            if (configDefault != null)
            {
                if (configDefault.Categories.Count > 0)
                {
                    ReadDatabase(configDefault.Categories, rootCategory, false);
                }
            }
        }

        /// <summary>
        /// This function sortes the subcategories
        /// </summary>
        /// <param name="cat"></param>
        /// <param name="user"></param>
        private void ReadDatabase(AECMaterialCategory cat, bool user)
        {
            try
            {
                if (cat == null)
                    return;
                bool sort = true;
                {
                    // Sort subcategories
                    cat.SortCategories(sort);
                    if (user)
                    {
                        // Sort subfolders

                        foreach (AECMaterialCategory subCat in cat.Children)
                        {
                            ReadDatabase(subCat, user);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Warning);
            }
        }

        /// <summary>
        /// Return the fulllpath file name where the CyAEC user database
        /// is located.
        /// </summary>
        /// <returns></returns>
        public static string GetUserDatabaseFilename()
        {
            string userConfigName = ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialConfigUserFile);
            string folder = Path.Combine(GlobalConfig.GetLocalStoragePath(true), userConfigName);
            // The extension is appended after combining, so the file sits directly in the local
            // storage folder.
            string filename = folder + CyConfig.DefaultConfigExtension;
            return filename;
        }

        /// <summary>
        /// Writes the default and user database to their configuration files.
        /// </summary>
        public void WriteDatabase()
        {
            CyConfig configDefault = null;
            CyConfig configUser = null;

            try
            {
                string configFileDefault = Path.Combine(GlobalConfig.AppCulturePath, ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialConfigDefaultFile) + CyConfig.DefaultConfigExtension);
                if (File.Exists(configFileDefault))
                {
                    configDefault = new CyConfig(configFileDefault);
                }
                else
                {
                    CyConfigStorageType storageType = CyConfigStorageType.DotProperties;
                    configDefault = new CyConfig(ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialConfigDefaultFile), false, storageType);
                }

                string configFileUser = string.Empty;
                if (!string.IsNullOrEmpty(GlobalConfig.UserMaterialPath) && Directory.Exists(GlobalConfig.UserMaterialPath))
                {
                    configFileUser = Path.Combine(GlobalConfig.UserMaterialPath, ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialConfigUserFile) + CyConfig.DefaultConfigExtension);
                }
                if (File.Exists(configFileUser))
                {
                    configUser = new CyConfig(configFileUser);
                }
                else
                {
                    configUser = new CyConfig(ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialConfigUserFile), true);
                }
            }
            catch (System.Exception e)
            {
                Logging.Log(this, ResourceHelper.GetString(CyAEC.Resources.Strings.strErrorWriteMaterialDB), e, LoggingType.Warning);
                return;
            }

            // Both configs are needed because shipped and user categories are written in one pass.
            if (configDefault == null | configUser == null)
                return;
            //Clear out the tree to have a fresh start
            configDefault.Categories.Clear();
            configUser.Categories.Clear();
            try
            {
                // Persistence is suppressed while the whole tree is written and resumed in the
                // finally block. Each file is persisted at most once, and it is still persisted if
                // writing throws partway.
                configDefault.SuppressPersistence = true;
                configUser.SuppressPersistence = true;
                WriteDatabase(configDefault.Categories, configUser.Categories, rootCategory);
            }
            finally
            {
                configDefault.SuppressPersistence = false;
                if (configDefault.HasUnpersistedChanges)
                {
                    bool bResults = configDefault.PersistChanges();
                }
                configUser.SuppressPersistence = false;
                if (configUser.HasUnpersistedChanges)
                {
                    configUser.PersistChanges();
                }
            }
        }

        /// <summary>
        /// Create the material object with the object name provided.
        /// If the object is not found a material class with all default values
        /// will be created.
        /// </summary>
        /// <param name="nameOrToken"></param>
        /// <param name="instantiateVisuMaterial">Should the associated Visu material be instantiated.
        /// If false, the AECMaterial.VisuMaterial will be null.
        /// </param>
        /// <param name="createDefaultIfNotFound">
        /// True value will create a default material with the passed in name.
        /// A false value will return a null value if the material cannot be found in the database.
        /// CreateMaterial passed the result through AECMaterial.Clone method before return
        /// it to caller.
        /// </param>
        /// <returns></returns>
        public AECMaterial CreateMaterial(string nameOrToken, bool instantiateVisuMaterial, bool createDefaultIfNotFound)
        {
            AECMaterial newMat;
            AECMaterial foundMat = FindMaterial(nameOrToken);

            if (foundMat == null) //not found in hash
            {
                if (createDefaultIfNotFound)
                {
                    // A material that is not found gets the default material name from resources,
                    // not nameOrToken.
                    newMat = new AECMaterial(ResourceHelper.GetString(CyAEC.Resources.Strings.strMaterialDefaultMaterialName));
                    if (instantiateVisuMaterial)
                    {
                        // Create visu material
                        newMat.CreateDefaultVisuMaterial();
                    }
                }
                else
                {
                    return null;
                }
            }
            else
            {
                // Make copy to cache
                newMat = foundMat.Clone() as AECMaterial;

                if (instantiateVisuMaterial)
                {
                    // Load visu representation from file
                    newMat.LoadVisuMaterial();
                }
            }

            return newMat;
        }

        /// <summary>
        /// Validates the database.
        /// </summary>
        /// <param name="showUserMessage">If true, this method will
        ///  present the user with messages indicating whether the
        /// validation passed or failed and to be shown or not</param>
        /// <returns>True if all validations succeed.
        /// False if any validation fails.
        /// The types of validation that might fail are:
        /// - Using invalid characters for materials or category names.
        /// The invalid characters are those assigned in InvalidCharacter array.
        /// - Having the same name even though it is not at the same tree level or in the
        /// same structure.
        /// </returns>
        public bool UserValidation(bool showUserMessage)
        {
            bool retValue = true;
            // Collect all invalid names
            StringCollection invalidNames = new StringCollection();
            // Both checks always run. A failed character check still goes on to report duplicates,
            // so two message boxes can appear.
            GatherInvalidNames(rootCategory, invalidNames);
            if (invalidNames.Count > 0)
            {
                retValue = false;
                if (showUserMessage)
                {
                    // Construct message
                    StringBuilder sb = new StringBuilder(ResourceHelper.GetString(CyAEC.Resources.Strings.msgInvalidCharName));
                    sb.Append(Environment.NewLine);
                    sb.Append("   ");
                    for (int i = 0; i < InvalidCharacters.Length; i++)
                    {
                        sb.Append(InvalidCharacters[i]);
                        if (i < InvalidCharacters.Length - 1)
                        {
                            sb.Append(",");
                        }
                    }
                    sb.Append(Environment.NewLine);
                    sb.Append(Environment.NewLine);
                    foreach (String s in invalidNames)
                    {
                        sb.Append(s);
                        sb.Append(Environment.NewLine);
                    }
                    // Show message
                    DialogResult dr = MessageBox.Show(null, sb.ToString(), ResourceHelper.GetString(CyAEC.Resources.Strings.strValidationFailed), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            // Get duplicates
            StringCollection allNames = new StringCollection();
            StringCollection duplicateNames = new StringCollection();
            FindDuplicateNames(rootCategory, allNames, duplicateNames);

            if (duplicateNames.Count > 0)
            {
                retValue = false;
                if (showUserMessage)
                {
                    StringBuilder sb = new StringBuilder(ResourceHelper.GetString(CyAEC.Resources.Strings.msgDupName));
                    sb.Append(Environment.NewLine);

                    foreach (String s in duplicateNames)
                    {
                        sb.Append(s);
                        sb.Append(Environment.NewLine);
                    }

                    DialogResult dr = MessageBox.Show(null, sb.ToString(), ResourceHelper.GetString(CyAEC.Resources.Strings.strValidationFailed), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            return retValue;
        }

        /// <summary>
        /// Find the material object with the name key or sharedParameter Token given.
        /// The function searches the whole database and returns the first one found.
        /// </summary>
        /// <param name="nameOrToken">a text name or an access sharedParameter
        /// GUID token associated with the object</param>
        /// <returns>a AECMaterial instance, null if nothing is found</returns>
        public AECMaterial FindMaterial(String nameOrToken)
        {
            return FindMaterial(rootCategory, nameOrToken);
        }

        /// <summary>
        /// Strips the prefix.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <returns></returns>
        public static string StripPrefix(string name)
        {
            if (name.StartsWith(USER_PREFIX))
            {
                // Replace removes every occurrence of the prefix, not just the leading one. Names
                // that do not start with it are returned unchanged. For example, "#UserPre##Brick"
                // becomes "Brick".
                return name.Replace(USER_PREFIX, String.Empty);
            }
            return name;
        }

        /// <summary>
        /// Adds the prefix.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="isUser">if set to <c>true</c> [is user].</param>
        /// <returns></returns>
        public static string AddPrefix(string name, bool isUser)
        {
            string retVal = name;
            if (isUser)
            {
                // The prefix is added at most once, so calling this again on a result returns it
                // unchanged.
                if (!name.StartsWith(USER_PREFIX))
                {
                    retVal = String.Format("{0}{1}", USER_PREFIX, name);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Recursively finds the specified material
        /// </summary>
        /// <param name="category">The category.</param>
        /// <param name="nameOrToken">The name or token.</param>
        /// <returns></returns>
        private static AECMaterial FindMaterial(AECMaterialCategory category, String nameOrToken)
        {
            // A null or empty key always returns null, so it never matches a material with an
            // empty name or token.
            if ((nameOrToken == null) || (nameOrToken.Length == 0))
                return null;

            // The match ignores case, and the name is tried before the token. All materials of a
            // category are checked before its subcategories, so the first hit in depth-first order
            // wins.
            foreach (AECMaterial mat in category.Materials)
            {
                if (String.Compare(mat.Name, nameOrToken, true) == 0)
                    return mat;
                if (String.Compare(mat.Token, nameOrToken, true) == 0)
                    return mat;
            }

            foreach (AECMaterialCategory cat in category.Children)
            {
                AECMaterial mat = FindMaterial(cat, nameOrToken);
                if (mat != null)
                    return mat;
            }

            return null;
        }

        private static void ReadDatabase(CyConfigCategoryCollection categories, AECMaterialCategory category, bool user)
        {
            foreach (CyConfigCategory cat in categories)
            {
                string nameToUse = cat.ItemName;
                // Indicate that this is indeed a user category from the file
                if (!nameToUse.StartsWith(USER_PREFIX) && user)
                {
                    nameToUse = String.Format("{0}{1}", USER_PREFIX, cat.ItemName);
                }
                // A config category that has options is a material. One without options is a
                // subcategory and is read recursively. A material whose ReadFromConfig fails is
                // silently dropped.
                if (cat.Options.Count > 0)
                {
                    AECMaterial mat = new AECMaterial();
                    if (mat.ReadFromConfig(cat))
                    {
                        mat.Name = nameToUse;
                        category.Materials.Add(mat);
                    }
                }
                else
                {
                    AECMaterialCategory subCat = new AECMaterialCategory(nameToUse, category);
                    category.Children.Add(subCat);
                    ReadDatabase(cat.Categories, subCat, user);
                }
            }
        }

        /// <summary>
        /// Writes the AECMaterialCategory into the passed in
        /// configuration categories
        /// </summary>
        /// <param name="categories">The categories.</param>
        /// <param name="category">The category.</param>
        private static void WriteDatabase(CyConfigCategoryCollection categories, AECMaterialCategory category)
        {
            foreach (AECMaterialCategory subCat in category.Children)
            {
                // Add config subcategory first and then write ourself
                WriteDatabase(categories[subCat.Name, true].Categories, subCat);
            }

            foreach (Materials.AECMaterial mat in category.Materials)
            {
                // In user categories the prefix is removed from the material's own Name, not just
                // from the written copy. Names in memory change as a side effect of writing.
                if (category.IsUserMaterial)
                {
                    if (mat.Name.StartsWith(USER_PREFIX))
                    {
                        mat.Name = StripPrefix(mat.Name);
                    }
                }
                CyConfigCategory cfg = categories[mat.Name, true];
                bool bResult = mat.WriteToConfig(cfg);
            }
        }

        /// <summary>
        /// Writes the AECMaterialCategory into the passed in
        /// configuration categories; user categories go to the user collection.
        /// </summary>
        /// <param name="categories">The categories.</param>
        /// <param name="categories1">The user categories.</param>
        /// <param name="category">The category.</param>
        private static void WriteDatabase(CyConfigCategoryCollection categories, CyConfigCategoryCollection categories1,
            AECMaterialCategory category)
        {
            // Only top-level categories are routed here. A user category goes to the user
            // collection with its prefix stripped, and every other category goes to the shipped
            // collection. Materials sitting directly under the root are not written by this
            // method.
            foreach (AECMaterialCategory subCat in category.Children)
            {
                // Add config subcategory first and then write ourself
                CyConfigCategory cCat = null;
                if (!subCat.IsUserMaterial)
                {
                    cCat = categories[subCat.Name, true];
                }
                else
                {
                    if (subCat.Name.StartsWith(USER_PREFIX))
                    {
                        // This renames the in-memory category. After a write, the user branch's
                        // name no longer carries USER_PREFIX.
                        subCat.Name = StripPrefix(subCat.Name);
                    }
                    cCat = categories1[subCat.Name, true];
                }
                WriteDatabase(cCat.Categories, subCat);
            }
        }

        /// <summary>
        /// Gathers all names that have an invalid character
        /// </summary>
        /// <param name="category"></param>
        /// <param name="names"></param>
        private static void GatherInvalidNames(AECMaterialCategory category, StringCollection names)
        {
            // The root's own name is not checked, only its descendants.
            foreach (AECMaterialCategory subCat in category.Children)
            {
                if ((subCat.Name.IndexOfAny(InvalidCharacters) >= 0))
                {
                    names.Add(subCat.Name);
                }
                GatherInvalidNames(subCat, names);
            }

            foreach (AECMaterial mat in category.Materials)
            {
                if ((mat.Name.IndexOfAny(InvalidCharacters) >= 0))
                {
                    names.Add(mat.Name);
                }
            }
        }

        /// <summary>
        /// Recursively finds duplicate names.
        /// </summary>
        /// <param name="category"></param>
        /// <param name="allNames"></param>
        /// <param name="duplicateNames"></param>
        private static void FindDuplicateNames(AECMaterialCategory category, StringCollection allNames, StringCollection duplicateNames)
        {
            foreach (AECMaterialCategory subCat in category.Children)
            {
                // Category and material names share one set, and the comparison is case-sensitive.
                // A category and a material with the same name count as duplicates, even on
                // different levels. Each repeat is listed, so three copies give two entries.
                if (allNames.Contains(subCat.Name))
                {
                    duplicateNames.Add(subCat.Name);
                }
                else
                {
                    allNames.Add(subCat.Name);
                }
                FindDuplicateNames(subCat, allNames, duplicateNames);
            }

            foreach (AECMaterial mat in category.Materials)
            {
                if (allNames.Contains(mat.Name))
                {
                    duplicateNames.Add(mat.Name);
                }
                else
                {
                    allNames.Add(mat.Name);
                }
            }
        }

        /// <summary>
        /// Exports the user materials.
        /// </summary>
        /// <returns></returns>
        public static bool ExportUserMaterials()
        {
            string userMatDB = GetUserDatabaseFilename();
            // Nothing is offered when the user database file does not exist yet.
            if (File.Exists(userMatDB))
            {
                SaveFileDialog saveFileDialogUserMaterialsDB = new System.Windows.Forms.SaveFileDialog();

                saveFileDialogUserMaterialsDB.FileName = CyAEC.Resources.Strings.strMaterialUserDatabaseFileName;
                saveFileDialogUserMaterialsDB.Filter = CyAEC.Resources.Strings.strMaterialUserDatabaseFileFilter;
                DialogResult result = saveFileDialogUserMaterialsDB.ShowDialog();
                if (DialogResult.OK == result)
                {
                    // An existing file at the chosen target is overwritten.
                    File.Copy(userMatDB, saveFileDialogUserMaterialsDB.FileName, true);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Gather all names of the categories and materials
        /// </summary>
        /// <param name="category"></param>
        /// <param name="allNames"></param>
        private static void GatherLoadedMaterialNames(AECMaterialCategory category, StringCollection allNames)
        {
            foreach (AECMaterial mat in category.Materials)
            {
                allNames.Add(mat.Name);
            }

            foreach (AECMaterialCategory subCat in category.Children)
            {
                GatherLoadedMaterialNames(subCat, allNames);
            }
        }

        /// <summary>
        /// Verifies if the passed in category exists in the passed
        /// in another category. Used in ImportUserMaterial only currently.
        /// </summary>
        /// <param name="pCategoryRight"></param>
        /// <param name="sNameLeft"></param>
        /// <returns></returns>
        private static AECMaterialCategory FindExistCategory(AECMaterialCategory pCategoryRight, string sNameLeft)
        {
            // The names are compared case-insensitively, with the prefix stripped from both. The
            // start category itself is tested first, then its subtree depth first.
            string sNameLeftNoUser = StripPrefix(pCategoryRight.Name);
            string sNameRightNoUser = StripPrefix(sNameLeft);

            if (String.Compare(sNameLeftNoUser, sNameRightNoUser, StringComparison.OrdinalIgnoreCase) == 0)
            {
                return pCategoryRight;
            }

            foreach (AECMaterialCategory subCat in pCategoryRight.Children)
            {
                AECMaterialCategory retCat = FindExistCategory(subCat, sNameLeft);
                if (retCat != null)
                    return retCat;
            }

            return null;
        }

        /// <summary>
        /// Imports the category into the target category classes passed in.
        /// Make a new category and only add in materials and categories that
        /// don't already exist in the target category or any target sub categories.
        /// </summary>
        /// <param name="loadedCategory">The loaded category.</param>
        /// <param name="originCategory">The category.</param>
        /// <param name="loadedMaterials">The loaded materials.</param>
        /// <param name="Conflicts">The dictionary of conflicts [Material Name, (ExistingCategory)] when the same material
        /// exists in the imported configuration file and target (origin is the exporting organization) configuration files.</param>
        private static void ImportUserCategory(
                AECMaterialCategory loadedCategory,
                AECMaterialCategory originCategory,
                StringCollection loadedMaterials,
                Dictionary<String, String> Conflicts
                )
        {
            // Find out if there is a category with the same name
            AECMaterialCategory origincat = FindExistCategory(originCategory, loadedCategory.Name);

            // If not found, create a new category and remove all materials
            // from it
            if (origincat == null)
            {
                // The loaded category is copied but its materials are cleared, so only the
                // non-conflicting ones are added back by the loop below.
                origincat = new AECMaterialCategory(loadedCategory);
                origincat.Materials.Clear();
                originCategory.Children.Add(origincat);
            }

            // Keep subcategories alphabetical
            origincat.SortCategories(true);

            // If new should be "User" category, strip "User" tag
            origincat.Name = StripPrefix(origincat.Name);

            // Next loop through all loaded materials and see if there is any
            // with the same name and only then add it to the origincat list
            foreach (IAECMaterial tst in loadedCategory.Materials)
            {
                // Check for existing material in the already loaded materials
                if (loadedMaterials.Contains(tst.Name) || loadedMaterials.Contains(StripPrefix(tst.Name)))
                {
                    // Add Conflicted materials to the conflict dictionary, if not already added.
                    if (!Conflicts.ContainsKey(tst.Name))
                    {
                        // A conflict is recorded once per material name, with the first category
                        // it was seen in, unprefixed.
                        Conflicts.Add(tst.Name, StripPrefix(loadedCategory.Name));
                    }
                    // don't add this material
                    continue;
                }

                // A name already present in the target category is skipped silently and is not
                // reported as a conflict.
                if (!LoadedMaterialListExist(origincat.Materials, tst.Name))
                {
                    origincat.Materials.Add(tst);
                }
            }

            // Recursively add all subcategories
            foreach (AECMaterialCategory loadSubCat in loadedCategory.Children)
            {
                ImportUserCategory(loadSubCat, origincat, loadedMaterials, Conflicts);
            }
        }

        /// <summary>
        /// Imports the user materials from a configuration file loaded into a category.
        /// </summary>
        /// <returns>True if any material was imported.</returns>
        private bool ImportUserMaterials(string configFile)
        {
            // Check configFile
            if (!File.Exists(configFile))
                return false;

            int nImports = 0;

            // Make a new top level AECMaterialCategory object
            AECMaterialCategory loadedCategories = new AECMaterialCategory(CyAEC.Resources.Strings.strMaterialTempMaterialRoot, true);

            // Load and Read configFile into loadedCategories AECMaterialCategory as a new category root (above User Category)
            CyConfig configLoaded = new CyConfig(configFile);
            if (configLoaded != null)
            {
                if (configLoaded.Categories.Count > 0)
                {
                    // Read configuration file materials and categories into loadedCategories AECMaterialCategory
                    ReadDatabase(configLoaded.Categories, loadedCategories, true);

                    // Tag the "User" category for this AECMaterialCategory
                    ReadDatabase(loadedCategories, true);
                    // Collect all existing names
                    StringCollection loadedMaterials = new StringCollection();
                    // Only the first top-level category of the imported file is counted and
                    // imported. Any further top-level categories read from the file are ignored.
                    GatherLoadedMaterialNames(loadedCategories.Children[0], loadedMaterials);

                    // Conflicting materials dictionary to rename materials with identical names and differing categories
                    Dictionary<String, String> Conflicts = new Dictionary<String, String>();
                    // Collect all existing names
                    StringCollection orgMaterials = new StringCollection();
                    GatherLoadedMaterialNames(rootCategory, orgMaterials);
                    // Import new materials
                    ImportUserCategory(loadedCategories.Children[0], rootCategory.Children[0], orgMaterials, Conflicts);
                    if (Conflicts.Count > 0)
                    {
                        // Get the Brivelin "File" menu string to add to conflicting material messages
                        String sBrivelinFileMenu = ResourceHelper.GetString(CyAEC.Resources.Strings.strFileMenu);

                        // Construct conflict message, at most 20 lines
                        StringBuilder sb = new StringBuilder(ResourceHelper.GetString(CyAEC.Resources.Strings.msgMatImportMatConflicts));
                        sb.Append(Environment.NewLine);
                        // The message is capped at 20 conflict lines. With 25 conflicts, the first
                        // 20 are listed, followed by a single "..." line.
                        int nrename = Math.Min(20, Conflicts.Count);
                        for (int i = 0; i < nrename; i++)
                        {
                            KeyValuePair<string, string> kvpConflicts = Conflicts.ElementAt(i);
                            sb.Append(String.Format("{0},{1},{2}", kvpConflicts.Key, sBrivelinFileMenu, kvpConflicts.Value));
                            sb.Append(Environment.NewLine);
                        }
                        // Extra line to indicate that there are more conflict renames
                        if (Conflicts.Count > nrename)
                        {
                            sb.Append("...");
                            sb.Append(Environment.NewLine);
                        }
                        // Show message
                        DialogResult dr = MessageBox.Show(null, sb.ToString(), ResourceHelper.GetString(CyAEC.Resources.Strings.strValidationFailed), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    // Number of materials read minus the conflicting ones
                    nImports = loadedMaterials.Count - Conflicts.Count;
                }
            }
            // Construct and show message
            String sInfoTitle = ResourceHelper.GetString(CyAEC.Resources.Strings.strValidationFailed);
            String sInfoText = string.Format("{0},{1},{2}", CyAEC.Resources.Strings.msgMatImported1, nImports, CyAEC.Resources.Strings.msgMatImported2);
            DialogResult drInfo = MessageBox.Show(null, sInfoText, sInfoTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);

            // Return and status for functions that need it
            return (nImports > 0);
        }

        /// <summary>
        /// Imports the user materials.
        /// </summary>
        /// <returns></returns>
        public static bool ImportUserMaterials()
        {
            OpenFileDialog openFileDialog = new System.Windows.Forms.OpenFileDialog();
            openFileDialog.Filter = CyAEC.Resources.Strings.strMaterialUserDatabaseFileFilter;
            DialogResult result = openFileDialog.ShowDialog();
            if (DialogResult.OK == result)
            {
                //Load new materials database
                if (File.Exists(openFileDialog.FileName))
                {
                    if (AECManager.MaterialDatabase.ImportUserMaterials(openFileDialog.FileName))
                    {
                        // The database is saved only when at least one material was imported.
                        AECManager.MaterialDatabase.WriteDatabase();
                    }
                }
            }
            // The result is true whether or not anything was imported or the dialog was cancelled.
            return true;
        }

        /// <summary>
        /// Check if there is an exist material with the same name.
        /// </summary>
        /// <param name="matList"></param>
        /// <param name="name"></param>
        /// <returns></returns>
        internal static bool LoadedMaterialListExist(CyAEC.Collections.AECMaterialList matList, string name)
        {
            foreach (IAECMaterial tst in matList)
            {
                // Ordinal comparison that ignores case, so "Brick" and "BRICK" match.
                if (String.Compare(name, tst.Name, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
