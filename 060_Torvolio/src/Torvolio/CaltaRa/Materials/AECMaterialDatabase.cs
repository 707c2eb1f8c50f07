using System;
using System.IO;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Specialized;

using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Materials
{
    /// <summary>
    ///     Datenbank zur Speicherung des Materialkataloges
    /// </summary>
    public class AECMaterialDatabase
    {
        #region Fields
        /// <summary>
        ///     Invalid characters for material names or tokens
        /// </summary>
        public static readonly char[] InvalidCharacters = { '\\' };

        /// <summary>
        /// Top of the category tree. Readonly, so ReadDatabase refills its children in place and
        /// never replaces it, and references handed out through Root stay valid across reloads.
        /// </summary>
        private readonly AECMaterialCategory root;
        // defaults section
        private readonly SortedList defaultHash = new SortedList();
        #endregion

        #region Constructors 
        /// <summary>
        ///     Standardkonstruktor
        /// </summary>
        public AECMaterialDatabase()
        {
            // The root's name comes from the resource file, so it depends on the UI culture.
            // WriteCategories never writes the root itself, only its children and materials, so
            // the name is never stored.
            root = new AECMaterialCategory(ResourceHelper.GetString("strMaterialDatabaseRootName"));
        }
        #endregion

        #region Properties 
        /// <summary>
        ///     Die erste Kategorie der Datenkbank.
        /// </summary>
        /// <value>Eine Kategorie.</value>
        public AECMaterialCategory Root
        {
            get { return root; }
        }
        #endregion

        #region Methods 
        /// <summary>
        ///     Liest die Standard-Einstellungen.
        /// </summary>
        public void ReadDefaults()
        {
            // test if config is in culture path
            CyConfig defaultsConfig = null;
            // A failure to open either config is only logged. defaultsConfig then stays null, and
            // the guard below keeps the previous defaults.
            try
            {
                // A culture-specific file next to the application wins over the per-user config of
                // the same name.
                string path = Path.Combine(PrilaZo.GlobalConfig.AppCulturePath, ResourceHelper.GetString("strMaterialDefaultsFileName") + CyConfig.DefaultConfigExtension);
                if (File.Exists(path))
                {
                    defaultsConfig = new CyConfig(path);
                }
                else  // nope, standard config location it is
                {
                    defaultsConfig = new CyConfig(ResourceHelper.GetString("strMaterialDefaultsFileName"), false, CyConfigStorageType.User);
                }
            }
            catch (Exception exc)
            { PrilaZo.Logging.Log(this, "ReadDefaults", exc, PrilaZo.LoggingType.Error); }
            // An unreadable or empty config returns before Clear, so earlier defaults survive a
            // failed reload.
            if (defaultsConfig == null || defaultsConfig.Categories.Count < 1)
                return;

            defaultHash.Clear();
            // Only the first config category is read. Any further categories in the defaults file
            // are ignored.
            foreach (CyConfigOption option in defaultsConfig.Categories[0].Options)
            {
                // Only non-null Reference options are kept. SortedList.Add throws on a duplicate
                // ItemName, so the defaults file must not repeat a key.
                if (option.ValueType == CyConfigValueType.Reference && option.Value != null)
                    defaultHash.Add(option.ItemName, option.Value);
            }
        }


        /// <summary>
        ///     Gets the default material name of the specified key.
        /// </summary>
        /// <param name="key">Type of default material.</param>
        /// <returns>
        ///     Default material name.
        /// </returns>
        public string GetDefaultMaterialName(string key)
        {
            // Returns null when the key is absent or the stored value is not a string. SortedList
            // throws on a null key.
            return defaultHash[key] as string;
        }

        /// <summary>
        ///     Reads the database.
        /// </summary>
        public void ReadDatabase()
        {
            // test if config is in culture path
            CyConfig databaseConfig = null;
            try
            {
                string path = Path.Combine(PrilaZo.GlobalConfig.AppCulturePath, ResourceHelper.GetString("strMaterialDatabaseFileName") + CyConfig.DefaultConfigExtension);
                if (File.Exists(path))
                {
                    databaseConfig = new CyConfig(path);
                }
                else  // nope, standard config location it is
                {
                    databaseConfig = new CyConfig(ResourceHelper.GetString("strMaterialDatabaseFileName"), false, CyConfigStorageType.User);
                }
            }
            catch (Exception exc)
            {
                PrilaZo.Logging.Log(this, "ReadDatabase", exc, PrilaZo.LoggingType.Error);
            }
            // As with the defaults, a failed or empty load leaves the current tree untouched
            // instead of clearing it.
            if (databaseConfig == null || databaseConfig.Categories.Count < 1)
                return;

            // Children and root.Materials are both cleared, so the tree is rebuilt from the
            // config alone on every reload.
            root.Children.Clear();
            root.Materials.Clear();
            // The config's top-level categories become the root's children. A config category with
            // options is a material, and one without options is a subcategory.
            ReadCategories(databaseConfig.Categories, root);
        }

        /// <summary>
        ///     Writes the database.
        /// </summary>
        public void WriteDatabase()
        {
            CyConfig databaseConfig = null;
            try
            {
                // test if config is in culture path
                string path = Path.Combine(PrilaZo.GlobalConfig.AppCulturePath, ResourceHelper.GetString("strMaterialDatabaseFileName") + CyConfig.DefaultConfigExtension);
                if (File.Exists(path))
                {
                    databaseConfig = new CyConfig(path);
                }
                else  // nope, standard config location it is
                {
                    databaseConfig = new CyConfig(ResourceHelper.GetString("strMaterialDatabaseFileName"), false, CyConfigStorageType.User);
                }
            }
            catch (Exception exc)
            {
                PrilaZo.Logging.Log(this, "WriteDatabase", exc, PrilaZo.LoggingType.Error);
            }
            // The write goes to the same file that ReadDatabase prefers, the culture-path copy
            // when it exists. A null config skips the write entirely and only the logged exception
            // remains.
            if (databaseConfig == null)
                return;

            // Clearing first makes the saved file mirror the tree exactly, so categories deleted
            // in memory disappear from the file.
            databaseConfig.Categories.Clear();
            try
            {
                // Persistence is held off while the whole tree is rebuilt, so the file is written
                // once at the end rather than once per change. The finally block still writes
                // whatever was rebuilt if WriteCategories throws partway.
                databaseConfig.SuppressPersistence = true;
                WriteCategories(databaseConfig.Categories, root);
            }
            finally
            {
                databaseConfig.SuppressPersistence = false;
                if (databaseConfig.HasUnpersistedChanges) databaseConfig.PersistChanges();
            }
        }

        /// <summary>
        ///     Writes the materials into a configuration file the user chooses.
        /// </summary>
        public static bool ExportUserMaterials()
        {
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.Filter = "*" + CyConfig.DefaultConfigExtension + "|*" + CyConfig.DefaultConfigExtension;
            if (dialog.ShowDialog() != DialogResult.OK)
                return false;
            return AECManager.MaterialDatabase.ExportUserMaterials(dialog.FileName);
        }

        /// <summary>
        ///     Writes the database and copies its configuration file to the file.
        /// </summary>
        internal bool ExportUserMaterials(string fileName)
        {
            WriteDatabase();
            string path = Path.Combine(PrilaZo.GlobalConfig.AppCulturePath, ResourceHelper.GetString("strMaterialDatabaseFileName") + CyConfig.DefaultConfigExtension);
            CyConfig databaseConfig = File.Exists(path) ? new CyConfig(path)
                : new CyConfig(ResourceHelper.GetString("strMaterialDatabaseFileName"), false, CyConfigStorageType.LocalUserAppData);
            if (!File.Exists(databaseConfig.Path))
                return false;
            File.Copy(databaseConfig.Path, fileName, true);
            return true;
        }

        /// <summary>
        ///     Adds the materials of a configuration file the user chooses and saves the database when any was added.
        /// </summary>
        public static bool ImportUserMaterials()
        {
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.Filter = "*" + CyConfig.DefaultConfigExtension + "|*" + CyConfig.DefaultConfigExtension;
            if (dialog.ShowDialog() == DialogResult.OK && AECManager.MaterialDatabase.ImportUserMaterials(dialog.FileName))
                AECManager.MaterialDatabase.WriteDatabase();
            return true;
        }

        /// <summary>
        ///     Adds the materials of the configuration file whose names the database does not hold yet, in categories
        ///     of the same names; true when any was added.
        /// </summary>
        internal bool ImportUserMaterials(string fileName)
        {
            if (!File.Exists(fileName))
                return false;
            AECMaterialCategory loaded = new AECMaterialCategory(string.Empty);
            ReadCategories(new CyConfig(fileName).Categories, loaded);
            return ImportCategory(loaded, root) > 0;
        }

        private int ImportCategory(AECMaterialCategory loaded, AECMaterialCategory target)
        {
            int added = 0;
            foreach (AECMaterial material in loaded.Materials)
            {
                if (FindMaterial(root, material.Name) == null)
                {
                    target.Materials.Add(material);
                    added++;
                }
            }
            foreach (AECMaterialCategory loadedChild in loaded.Children)
            {
                AECMaterialCategory targetChild = null;
                foreach (AECMaterialCategory child in target.Children)
                    if (string.Compare(child.Name, loadedChild.Name, StringComparison.OrdinalIgnoreCase) == 0)
                        targetChild = child;
                if (targetChild == null)
                {
                    targetChild = new AECMaterialCategory(loadedChild.Name, target);
                    target.Children.Add(targetChild);
                }
                added += ImportCategory(loadedChild, targetChild);
            }
            return added;
        }

        /// <summary>
        ///     Creates a new material by cloning the specified material.
        /// </summary>
        /// <param name="nameOrToken">Material name or token to clone.</param>
        /// <param name="instantiateVisuMaterial">Return the material with instantiated visualization material.</param>
        /// <param name="createDefaultIfNotFound">Create default material if material not found.</param>
        /// <returns>
        ///     Created material or null if material not found.
        /// </returns>
        public AECMaterial CreateMaterial(string nameOrToken, bool instantiateVisuMaterial, bool createDefaultIfNotFound)
        {
            // Name and token are both matched case-insensitively, and the first hit in depth-first
            // order wins.
            var material = FindMaterial(nameOrToken);
            if (material == null)
            {
                if (createDefaultIfNotFound)
                {
                    // The fallback material is new and unnamed in the catalogue. It is not added
                    // to the database.
                    material = new AECMaterial(ResourceHelper.GetString("strDefaultMaterialName"));
                    if (instantiateVisuMaterial) material.CreateDefaultVisuMaterial();
                }
                else
                    return null;
            }
            else
            {
                // A clone is returned, so callers can change it without altering the catalogue
                // entry.
                material = (AECMaterial)material.Clone();
                if (instantiateVisuMaterial) material.LoadVisuMaterial();
            }
            return material;
        }

        /// <summary>
        ///     Validates the data base.
        /// </summary>
        /// <param name="showUserMessage">Show usermessage if validation fails.</param>
        /// <returns>
        ///     True if successful, false otherwise.
        /// </returns>
        public bool UserValidation(bool showUserMessage)
        {
            bool valid = true;
            var invalidName = new StringCollection();
            // Both checks always run, so a single call can show two message boxes, one for invalid
            // characters and one for duplicates.
            ValidateInvalidCharacters(root, invalidName);
            if (invalidName.Count > 0)
            {
                valid = false;
                if (showUserMessage)
                {
                    var builder = new System.Text.StringBuilder(ResourceHelper.GetString("msgMatInvalidCharacter"));
                    builder.Append(Environment.NewLine);
                    builder.Append("(");
                    for (int i = 0; i < InvalidCharacters.Length; i++)
                    {
                        builder.Append(InvalidCharacters[i]);
                        if (i < InvalidCharacters.Length - 1)
                        {
                            builder.Append(", ");
                        }
                    }
                    builder.Append(")");
                    builder.Append(Environment.NewLine);
                    foreach (var name in invalidName)
                    {
                        builder.Append(name);
                        builder.Append(Environment.NewLine);
                    }
                    MessageBox.Show(null, builder.ToString(), ResourceHelper.GetString("strAECMaterialDatabase"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            // Category and material names share one namespace. A category named like a material
            // counts as a duplicate, because WriteCategories keys both by name in the same config
            // collection.
            var storedNames = new StringCollection();
            var duplicateNames = new StringCollection();
            ValidateDuplicateNames(root, storedNames, duplicateNames);
            if (duplicateNames.Count > 0)
            {
                valid = false;
                if (showUserMessage)
                {
                    var builder = new System.Text.StringBuilder(ResourceHelper.GetString("msgMatDuplicateNames"));
                    builder.Append(Environment.NewLine);
                    foreach (var name in duplicateNames)
                    {
                        builder.Append(name);
                        builder.Append(Environment.NewLine);
                    }
                    MessageBox.Show(null, builder.ToString(), ResourceHelper.GetString("strAECMaterialDatabase"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            return valid;
        }
        /// <summary>
        ///     Sucht nach einem Material innerhalb der Datenbank.
        /// </summary>
        /// <param name="nameOrToken">Name or token to find the material for.</param>
        /// <returns>
        ///     Material gefunden, null sonst.
        /// </returns>
        public AECMaterial FindMaterial(string nameOrToken)
        {
            return FindMaterial(root, nameOrToken);
        }
        /// <summary>
        ///     Cyclic search for a material in a category
        /// </summary>
        /// <param name="cat">Category to start searching in.</param>
        /// <param name="nameOrToken">Name or Token to find.</param>
        /// <returns>
        ///     Material on success, null otherwise.
        /// </returns>
        private static AECMaterial FindMaterial(AECMaterialCategory cat, string nameOrToken)
        {
            // A null or empty key never matches, even a material with an empty name or token.
            if (nameOrToken == null || nameOrToken.Length == 0) return null;
            foreach (AECMaterial material in cat.Materials)
            {
                // Name and token are tested per material before moving on, so a token of an
                // earlier material beats the name of a later one.
                if (string.Compare(material.Name, nameOrToken, true) == 0) return material;
                if (string.Compare(material.Token, nameOrToken, true) == 0) return material;
            }
            // Materials of a category are searched before its subcategories.
            foreach (AECMaterialCategory category in cat.Children)
            {
                AECMaterial material = FindMaterial(category, nameOrToken);
                if (material != null)
                    return material;
            }
            return null;
        }
        /// <summary>
        ///     Cyclic read of config categories into material categories.
        /// </summary>
        /// <param name="configCats">Config Category.</param>
        /// <param name="materialCat">Material Category.</param>
        private static void ReadCategories(CyConfigCategoryCollection configCats, AECMaterialCategory materialCat)
        {
            foreach (CyConfigCategory cat in configCats)
            {
                // Whether an entry is a material or a category is decided only by whether it has
                // options. A material that writes no options would be read back as an empty
                // category.
                if (cat.Options.Count > 0)
                {
                    var material = new AECMaterial();
                    // Entries that fail ReadFromConfig are dropped silently.
                    if (material.ReadFromConfig(cat))
                        materialCat.Materials.Add(material);
                }
                else
                {
                    var matCat = new AECMaterialCategory(cat.ItemName, materialCat);
                    materialCat.Children.Add(matCat);
                    ReadCategories(cat.Categories, matCat);
                }
            }
        }


        /// <summary>
        ///     Cyclic write of materials into config categories into material categories.
        /// </summary>
        /// <param name="configCats">Config Catgegory.</param>
        /// <param name="materialCat">Material Category.</param>
        private static void WriteCategories(CyConfigCategoryCollection configCats, AECMaterialCategory materialCat)
        {
            foreach (AECMaterialCategory subCat in materialCat.Children)
            {
                // The indexer with true creates the config category on demand. A subcategory and a
                // material with the same name in one category would share one config entry.
                WriteCategories(configCats[subCat.Name, true].Categories, subCat);
            }
            foreach (AECMaterial material in materialCat.Materials)
            {
                var config = configCats[material.Name, true];
                material.WriteToConfig(config);
            }
        }


        /// <summary>
        ///     Validates the invalide characters.
        /// </summary>
        /// <param name="materialCategory">The material category.</param>
        /// <param name="invalidName">Name of the invalid.</param>
        private static void ValidateInvalidCharacters(AECMaterialCategory materialCategory, StringCollection invalidName)
        {
            foreach (AECMaterialCategory category in materialCategory.Children)
            {
                // Only names are checked. Tokens are not validated here, although
                // InvalidCharacters also covers tokens.
                if (category.Name.IndexOfAny(InvalidCharacters) >= 0)
                    invalidName.Add(category.Name);
                ValidateInvalidCharacters(category, invalidName);
            }
            foreach (AECMaterial material in materialCategory.Materials)
            {
                if (material.Name.IndexOfAny(InvalidCharacters) >= 0)
                    invalidName.Add(material.Name);
            }
        }

        /// <summary>
        ///     Validates the duplicate names.
        /// </summary>
        /// <param name="materialCategory">The material category.</param>
        /// <param name="storedNames">The stored names.</param>
        /// <param name="duplicateNames">The duplicate names.</param>
        private static void ValidateDuplicateNames(AECMaterialCategory materialCategory, StringCollection storedNames, StringCollection duplicateNames)
        {
            foreach (AECMaterialCategory category in materialCategory.Children)
            {
                // The comparison is case-sensitive, unlike FindMaterial, so names differing only
                // in case pass validation but are ambiguous when looked up.
                if (storedNames.Contains(category.Name))
                    duplicateNames.Add(category.Name);
                else
                    storedNames.Add(category.Name);
                ValidateDuplicateNames(category, storedNames, duplicateNames);
            }
            foreach (AECMaterial material in materialCategory.Materials)
            {
                if (storedNames.Contains(material.Name))
                    duplicateNames.Add(material.Name);
                else
                    storedNames.Add(material.Name);
            }
        }
        #endregion
    }
}
