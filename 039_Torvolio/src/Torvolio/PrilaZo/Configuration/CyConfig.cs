/*
 * Loads, holds and saves a tree of configuration categories as an XML file, whose path is either
 * given directly or built from a local storage folder plus a name. Constructors settle the file
 * path and then read that file, if it exists, into the lazily created category collection. Changes
 * raised by that collection set both the inherited change flag and a separate unpersisted flag.
 * PersistChanges writes only while the unpersisted flag is set, keeps the previous file as a
 * backup, and raises ChangesPersisted after a successful call. ReadFromXml and WriteToXml together
 * define the XML layout and must agree on it.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.XPath;
using Torvolio.PrilaZo.IO;
using System.Xml.Schema;

namespace Torvolio.PrilaZo.Configuration
{

    public class CyConfig : CyConfigBase
    {

        /// <summary>
        /// Category paths are split only on backslash; FindCategory relies on this to strip a
        /// leading configuration name.
        /// </summary>
        public static readonly char[] CategoryPathSeparators = new char[] { '\\' };
        public static readonly string DefaultPathSeparator = "\\";

        public static readonly char EnumValueSeparator = ':';

        public static readonly char DefaultTypeSubTypeSeparator = ':';
        public static readonly char DefaultPrefixIndexSeparator = '_';

        /// <summary>
        /// These values are read from resources when the class is first used.
        /// DefaultConfigExtension is appended to names by the storage-path constructor, and
        /// DefaultBackupExtension names the copy kept by WriteConfiguration.
        /// </summary>
        public static string DefaultSubPath = ResourceHelper.GetString("strDefaultSubPath");
        public static string DefaultConfigName = ResourceHelper.GetString("strDefaultConfigName");
        public static string DefaultConfigExtension = ResourceHelper.GetString("strDefaultConfigExt");
        public static string DefaultBackupExtension = ResourceHelper.GetString("strDefaultBackupExt");

        /// <summary>
        /// Constructor built to contain the minimum needed to get a default instance initialized
        /// </summary>
        public CyConfig(string fileName)
        {
            // This constructor needs an existing file and throws BaseArgumentException otherwise.
            // ItemName is first taken from the file name without its extension, and a successful
            // read may replace it with the name stored in the file.
            if (File.Exists(fileName) == false)
            {
                throw new BaseArgumentException("File doesn't exist!", fileName);
            }

            this.fullName = fileName;
            this.ItemName = System.IO.Path.GetFileNameWithoutExtension(this.fullName);

            // try to open resulting file
            this.ReadConfiguration(null);
        }

        // some overloads
        public CyConfig(string fileName, bool useConfigSubPath)
            : this(fileName, useConfigSubPath, false, CyConfigStorageType.LocalUserAppData)
        {
        }

        /// <summary>
        /// Passing true for localPath makes the storage type count; the two-argument overload
        /// passes false, so its LocalUserAppData argument is not used.
        /// </summary>
        public CyConfig(string fileName, bool useConfigSubPath, CyConfigStorageType storageType)
            : this(fileName, useConfigSubPath, true, storageType)
        {
        }

        /// <summary>
        /// fileName is expected without an extension, since DefaultConfigExtension is appended
        /// after it is combined with the storage folder. A missing file is not an error here:
        /// ReadConfiguration returns false and the instance starts empty with unpersisted changes
        /// pending, so the first PersistChanges creates the file.
        /// </summary>
        protected CyConfig(string fileName, bool useConfigSubPath, bool localPath, CyConfigStorageType storageType)
        {
            string path = localPath ? GlobalConfig.GetLocalStoragePath(storageType, useConfigSubPath) :
                GlobalConfig.GetLocalStoragePath(useConfigSubPath);
            this.fullName = System.IO.Path.Combine(path, fileName);

            // by default all files are saved as xml
            this.fullName += DefaultConfigExtension;
            this.ItemName = System.IO.Path.GetFileNameWithoutExtension(this.fullName);

            // try to open resulting file
            this.ReadConfiguration(null);
        }

        /// <summary>
        /// Copies only the inherited fields; the path stays empty and the categories are created on
        /// first use.
        /// </summary>
        public CyConfig(CyConfigBase baseItem)
            : base(baseItem)
        {
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="config">configuration to copy</param>
        public CyConfig(CyConfig config)
            : base(config)
        {
            this.fullName = config.Path;
            // The Categories setter stores a clone of the source collection and wires its Changed
            // events to this instance.
            this.Categories = config.Categories;
        }

        public event EventHandler ChangesPersisted;

        /// <summary>
        /// Read-only indexer that passes true to both the category lookup and the option lookup,
        /// hands defaultValue to the option lookup, and returns the Value of the option it gets
        /// back.
        /// </summary>
        public object this[string path, string key, object defaultValue]
        {
            get
            {
                return this.Categories[path, true].Options[key, true, defaultValue].Value;
            }
        }


        /// <summary>
        /// Write-only indexer; a null option is skipped silently. The != test compares object
        /// references, so a boxed 5 replacing another boxed 5 still counts as different, and the
        /// assignment, with whatever notification the option raises, still runs.
        /// </summary>
        public object this[string path, string key]
        {
            set
            {
                CyConfigOption option = this.Categories[path, true].Options[key, true];
                if (option != null)
                {
                    if (option.Value != value)
                    {
                        option.Value = value;
                    }
                }
            }
        }

        public CyConfigCategoryCollection Categories
        {
            get
            {
                // Created on first access and wired to two handlers. OnChanged forwards the
                // collection's events and may set HasChanges, and ConfigChanged marks the
                // configuration as needing a write.
                if (null == this.cateogries)
                {
                    this.cateogries = new CyConfigCategoryCollection();
                    this.cateogries.Parent = this;
                    this.cateogries.Changed += this.OnChanged;
                    this.cateogries.Changed += this.ConfigChanged;
                }
                return this.cateogries;
            }

            set
            {
                // The given collection is cloned, so later edits to the caller's collection do not
                // reach this configuration, and a null value throws. The previous collection keeps
                // its subscriptions to this instance.
                this.cateogries = (CyConfigCategoryCollection)value.Clone();
                this.cateogries.Parent = this;
                this.cateogries.Changed += this.OnChanged;
                this.cateogries.Changed += this.ConfigChanged;
            }
        }

        public string Path
        {
            get { return this.fullName; }
            set
            {
                // Assigning an equal path, compared case-sensitively, does nothing; a different
                // path raises Changed for this configuration.
                if (string.Compare(this.fullName, value) == 0)
                {
                    return;
                }

                this.fullName = value;
                this.OnChanged(this, new CyConfigEventArgs(this, CyConfigBaseAction.Changed));
            }
        }

        public bool HasUnpersistedChanges
        {
            get { return unpersistedChanges; }
            set { unpersistedChanges = value; }
        }

        public bool SuppressPersistence
        {
            get { return this.suppressPersistence; }
            set { this.suppressPersistence = value; }
        }

        public override CyConfig Configuration
        {
            get
            {
                return this;
            }
        }

        /// <summary>
        /// Returns false without writing or raising the event while SuppressPersistence is set. The
        /// lock on the type object serializes writes from all instances in the process.
        /// WriteConfiguration also returns true when there was nothing to write, so
        /// ChangesPersisted fires after every successful call and not only after an actual write.
        /// </summary>
        public bool PersistChanges()
        {
            bool retVal = false;

            if (this.suppressPersistence == true)
            {
                return retVal;
            }

            lock (typeof(CyConfig))
            {
                retVal = this.WriteConfiguration(null);
            }

            if (true == retVal)
            {
                this.FireChangesPersisted(null);
            }

            return retVal;
        }


        /// <summary>
        /// Returns a given configuration category
        /// </summary>
        /// <param name="keyOrPath">Path in old style eg. Editor\Program</param>
        public CyConfigCategory FindCategory(string keyOrPath)
        {
            // Example: with ItemName Editor, Editor\Program becomes Program and Editor alone
            // becomes an empty string. A first segment that differs, even only in case, leaves the
            // path as given.
            string[] keyOrPathElements = keyOrPath.Split(CyConfig.CategoryPathSeparators);
            if (keyOrPathElements[0] == this.ItemName)
            {
                keyOrPath = string.Join(CyConfig.DefaultPathSeparator, keyOrPathElements, 1, keyOrPathElements.Length - 1);
            }

            return this.Categories.FindCategory(keyOrPath);
        }

        public string ToXml()
        {
            MemoryStream stream = new MemoryStream();
            // WriteToXml rethrows after logging, so a failed serialization reaches the caller of
            // ToXml.
            this.WriteToXml(stream);
            // The bytes are decoded as UTF-8, as the document declares, and the byte order mark
            // is dropped from the returned string.
            string retVal = Encoding.UTF8.GetString(stream.ToArray()).TrimStart('\uFEFF');
            stream.Close();
            return retVal;
        }

        public void TraceCategories()
        {
            this.TraceCategoryCollection(this.Categories);
        }

        /// <summary>
        /// Writes the FullPath of this collection and then, depth first, of each subcategory's
        /// collection, one trace line per collection.
        /// </summary>
        internal void TraceCategoryCollection(CyConfigCategoryCollection categories)
        {
            Trace.WriteLine(categories.FullPath);
            foreach (CyConfigCategory category in categories)
            {
                this.TraceCategoryCollection(category.Categories);
            }
        }

        protected virtual void FireChangesPersisted(EventArgs e)
        {
            EventHandler handler = ChangesPersisted;
            if (null != handler)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// Returns false when the file is absent or the stream cannot be opened. FileShare.None
        /// makes the open fail while another handle on the file is open. ReadFromXml logs its own
        /// errors and does not rethrow them, so a file that does not parse still returns true and
        /// clears HasUnpersistedChanges.
        /// </summary>
        private bool ReadConfiguration(FileEncryptionHandler handler)
        {
            if (!File.Exists(this.Path))
            {
                return false;
            }

            Stream stream = null;
            try
            {
                // decrypt if necessary
                stream = handler != null ? handler.CreateDecryptorStream(this.Path) : new FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.None);
                this.ReadFromXml(stream);
                this.HasUnpersistedChanges = false;
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, "ReadConfiguration", ex.ToString(), LoggingType.ExceptionCaught);
            }
            finally
            {
                if (null != stream)
                {
                    stream.Close();
                }
            }
            return false;
        }

        private bool WriteConfiguration(FileEncryptionHandler handler)
        {
            Stream stream = null;
            try
            {
                // Nothing is written while no change is pending, and the method still returns
                // true.
                if (this.HasUnpersistedChanges == true)
                {
                    if (File.Exists(this.Path))
                    {
                        // Any older backup is deleted and the current file is moved into its
                        // place, so after a save the backup holds the previous contents. If the
                        // write below then fails, the main file may be missing or partly written
                        // while the backup keeps the last saved version.
                        string backupName = System.IO.Path.ChangeExtension(this.Path, DefaultBackupExtension);
                        File.Delete(backupName);
                        File.Move(this.Path, backupName);
                    }
                    else
                    {
                        // On a first save the target folder is created if it does not exist.
                        string pathName = System.IO.Path.GetDirectoryName(this.Path);
                        if (!Directory.Exists(pathName))
                        {
                            Directory.CreateDirectory(pathName);
                        }
                    }

                    // Change flags on this object and its categories are cleared before
                    // serialization and are not restored if the write fails.
                    this.AcceptChanges();
                    // FileMode.Create creates the file or truncates an existing one.
                    stream = handler != null ? handler.CreateEncryptorStream(this.Path) : new FileStream(Path, FileMode.Create, FileAccess.Write, FileShare.None);
                    this.WriteToXml(stream);
                    // WriteToXml logs and rethrows its errors, so this flag is cleared only when
                    // serialization succeeded.
                    this.HasUnpersistedChanges = false;
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, "WriteConfiguration", ex.ToString(), LoggingType.ExceptionCaught);
            }
            finally
            {
                if (null != stream)
                {
                    stream.Close();
                }
            }

            return false;
        }

        private void ReadFromXml(Stream stream)
        {
            try
            {
                XmlDocument xmlDoc = new XmlDocument();

                xmlDoc.Load(stream);

                // The navigator moves down to the document's first child, on to the next sibling,
                // and down once more. The attributes are read only when that last step lands on an
                // element named Configuration, compared without case, that has attributes.
                XPathNavigator navigator = xmlDoc.CreateNavigator();
                navigator.MoveToFirstChild();
                navigator.MoveToNext();

                if (navigator.MoveToFirstChild() &&
                    String.Compare(navigator.Name, "Configuration", true) == 0 && navigator.HasAttributes)
                {
                    XPathNavigator configNavigator = navigator.Clone();
                    // The first attribute is taken as ItemName whatever its name, which matches
                    // WriteToXml setting ItemName before Hidden. Later attributes named Category
                    // or Hidden are applied and others are ignored. These setters raise Changed
                    // and can set HasChanges, but they do not touch the unpersisted flag.
                    if (configNavigator.MoveToFirstAttribute())
                    {
                        this.ItemName = configNavigator.Value;
                        while (configNavigator.MoveToNextAttribute())
                        {
                            switch (configNavigator.Name)
                            {
                                case "Category":
                                    this.Category = configNavigator.Value;
                                    break;

                                case "Hidden":
                                    this.Hidden = XmlConvert.ToBoolean(configNavigator.Value);
                                    break;
                            }
                        }
                    }
                }

                // The categories read from wherever the navigator stands, whether or not the
                // Configuration element was matched.
                this.Categories.ReadFromNavigator(navigator);
            }
            catch (Exception ex)
            {
                // Load and parse errors end here and are only logged, unlike in WriteToXml, which
                // rethrows.
                Logging.Log(this, "ReadFromXml(Stream)", ex.ToString(), LoggingType.ExceptionCaught);
            }
        }

        private void WriteToXml(Stream stream)
        {
            try
            {
                XmlDocument xmlDoc = new XmlDocument();
                // Layout written: an XML declaration naming UTF-8, a ConfigurationFile root, and
                // one Configuration element carrying ItemName and, only when true, Hidden. The
                // categories write themselves under that element. Category is not written.
                XmlElement xmlRoot = xmlDoc.CreateElement("ConfigurationFile");
                xmlDoc.AppendChild(xmlRoot);
                XmlDeclaration declaration = xmlDoc.CreateXmlDeclaration("1.0", Encoding.UTF8.HeaderName, null);
                xmlDoc.InsertBefore(declaration, xmlRoot);
                XmlElement xmlConfigRoot = xmlDoc.CreateElement("Configuration");
                xmlConfigRoot.SetAttribute("ItemName", this.ItemName);
                if (this.Hidden != false)
                {
                    xmlConfigRoot.SetAttribute("Hidden", XmlConvert.ToString(this.Hidden));
                }
                xmlRoot.AppendChild(xmlConfigRoot);

                this.Categories.WriteToXml(xmlDoc, xmlConfigRoot);

                xmlDoc.Save(stream);
            }
            catch (Exception ex)
            {
                Logging.Log(this, "WriteToXml(Stream)", ex.ToString(), LoggingType.ExceptionCaught);
                // Rethrowing lets WriteConfiguration and ToXml see the failure.
                throw;
            }
        }

        public override object Clone()
        {
            CyConfig retVal = null;

            // The copy is built from a cloned CyConfigBase, so name, category, Hidden and ReadOnly
            // carry over, and ResetChanged drops any Changed handlers on it. Path goes through its
            // setter, so for a non-empty path the copy's HasChanges becomes true. The category
            // collection is cloned here and again by the Categories setter, which wires the copy
            // to its own collection.
            CyConfigBase configBase = (CyConfigBase)base.Clone();
            if (configBase != null)
            {
                retVal = new CyConfig(configBase);
                retVal.ResetChanged();

                retVal.Path = this.Path;
                retVal.HasUnpersistedChanges = this.HasUnpersistedChanges;
                retVal.Categories = (CyConfigCategoryCollection)this.Categories.Clone();
            }

            return retVal;
        }

        public override bool HasChanges
        {
            get
            {
                bool retVal = false;
                // The collection's flag is read only if the collection was already created, so
                // reading HasChanges never creates it. The setter touches only the inherited flag.
                if (this.cateogries != null)
                {
                    retVal = this.cateogries.HasChanges;
                }
                return base.HasChanges || retVal;
            }

            set
            {
                base.HasChanges = value;
            }
        }

        /// <summary>
        /// Clears the categories' flags first, then this object's own flag.
        /// </summary>
        public override void AcceptChanges()
        {
            if (this.cateogries != null)
            {
                this.cateogries.AcceptChanges();
            }
            base.AcceptChanges();
        }

        /// <summary>
        /// Hooked only to the category collection, so changes to this object's own properties, such
        /// as Path, do not set the unpersisted flag.
        /// </summary>
        private void ConfigChanged(Object sender, CyConfigBaseEventArgs e)
        {
            this.unpersistedChanges = true;
        }

        private bool suppressPersistence = false;

        private CyConfigCategoryCollection cateogries = null;

        /// <summary>
        /// Starts true, so a configuration that was not read from a file is written on the first
        /// PersistChanges.
        /// </summary>
        private bool unpersistedChanges = true;

        private string fullName = string.Empty;
    }
}
