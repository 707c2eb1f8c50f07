/*
 * Holds the options of the directory-conversion dialog, copies them between instances, loads them
 * from and saves them to a configuration category, and supplies the dialog page that edits them.
 * ReadDefaults fills the properties from stored options, and WriteDefaults stores them back and
 * persists the configuration. AddDialogPages hands this same instance to a ConvertDirectoryPage,
 * so the page edits it directly. Clone builds its copy through the copy constructor. CopyValuesTo
 * copies all six properties, including CurrentDirectory, which the defaults methods neither read
 * nor write.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Wrapper;
using Torvolio.CyGUI.Dialogs;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PlugIns.Converter;

namespace ConverterDialogs
{
    internal class ConvertDialogSettings : Torvolio.CyGUI.Base.CyDialogData, Torvolio.CyGUI.Base.ICyDialogDefaultsProvider, Torvolio.CyGUI.Base.ICyDialogPageProvider
    {
        /// <summary>
        /// Keeps the field initializers: KeepSameDirectory true, both include flags false, empty
        /// directory strings and FileHandle Ask.
        /// </summary>
        internal ConvertDialogSettings()
        {
        }

        /// <summary>
        /// Starts from those same initializers, then takes over the values of b through
        /// CopyValuesFrom.
        /// </summary>
        internal ConvertDialogSettings(ConvertDialogSettings b)
        {
            CopyValuesFrom(b);
        }

        public override Object Clone()
        {
            return new ConvertDialogSettings(this);
        }

        /// <summary>
        /// Throws on a null destination and does nothing when the destination is this instance. A
        /// destination of another CyDialogData type is silently ignored.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }
            ConvertDialogSettings b = destination as ConvertDialogSettings;
            if (b == null)
            {
                return;
            }
            b.KeepSameDirectory = KeepSameDirectory;
            b.IncludeStructure = IncludeStructure;
            b.IncludeSubDirs = IncludeSubDirs;
            b.TargetDirectory = TargetDirectory;
            b.CurrentDirectory = CurrentDirectory;
            b.FileHandle = FileHandle;
        }

        /// <summary>
        /// Reads each of the five stored options on its own. A missing option makes the method
        /// return false but does not stop the other options from being read. A null category
        /// returns false and changes nothing.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool resources = true;
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory != null)
            {
                // These option names must match the ones WriteDefaults stores.
                CyConfigOption item = configCategory.Options["SameDir"];
                if (item == null)
                {
                    resources = false;
                }
                else
                {
                    // A null value falls back to false, so KeepSameDirectory can end up false even
                    // though its field starts as true. A non-null value that is not a bool throws
                    // InvalidCastException from the cast.
                    this.KeepSameDirectory = (bool)((item.Value != null ? (bool)item.Value : false));
                }
                item = configCategory.Options["WithStructure"];
                if (item == null)
                {
                    resources = false;
                }
                else
                {
                    // A null value falls back to true, while the field initializer starts
                    // IncludeStructure at false.
                    this.IncludeStructure = (bool)((item.Value != null ? (bool)item.Value : true));
                }
                item = configCategory.Options["WithSubDirs"];
                if (item == null)
                {
                    resources = false;
                }
                else
                {
                    // Uses the same null fallback to true as IncludeStructure.
                    this.IncludeSubDirs = (bool)((item.Value != null ? (bool)item.Value : true));
                }
                item = configCategory.Options["TargetDirectory"];
                if (item == null)
                {
                    resources = false;
                }
                else
                {
                    TargetDirectory = (string)((item.Value != null ? (string)item.Value : string.Empty));
                }
                item = configCategory.Options["FileHandling"];
                if (item == null)
                {
                    resources = false;
                }
                else
                {
                    // A null stored value gives Overwrite, not the Ask value the field starts
                    // with.
                    FileHandle = (Torvolio.PlugIns.Converter.FileHandling)((item.Value != null ? (Torvolio.PlugIns.Converter.FileHandling)item.Value : Torvolio.PlugIns.Converter.FileHandling.Overwrite));
                }
            }
            else
            {
                resources = false;
            }
            return resources;
        }

        /// <summary>
        /// Writes the same five options that ReadDefaults reads. CurrentDirectory is not stored. A
        /// null category returns false and writes nothing.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool resources = true;
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory != null)
            {
                // Uses the indexer overload with true as its second argument. If it still yields
                // null, that option is skipped, and the result is not affected.
                CyConfigOption item = configCategory.Options["SameDir", true];
                if (item != null)
                {
                    item.Value = this.KeepSameDirectory;
                }
                item = configCategory.Options["WithStructure", true];
                if (item != null)
                {
                    item.Value = this.IncludeStructure;
                }
                item = configCategory.Options["WithSubDirs", true];
                if (item != null)
                {
                    item.Value = this.IncludeSubDirs;
                }
                item = configCategory.Options["TargetDirectory", true];
                if (item != null)
                {
                    item.Value = TargetDirectory;
                }
                item = configCategory.Options["FileHandling", true];
                if (item != null)
                {
                    item.Value = FileHandle;
                }
                // The result comes only from PersistChanges, so a skipped option cannot turn it
                // false.
                resources = configCategory.Configuration.PersistChanges();
            }
            else
            {
                resources = false;
            }
            return resources;
        }

        /// <summary>
        /// Returns false for null args and adds no page. Otherwise it always returns true.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
            {
                return false;
            }
            ConvertDirectoryPage convertDirectoryPage = new ConvertDirectoryPage();
            // The page gets this instance itself, not a clone, so edits made on the page land
            // directly in these properties.
            convertDirectoryPage.SetDataReference(this);
            convertDirectoryPage.ListImage = ResourceHelper.LoadBitmap("imgFolder");
            // Nests the page under the given parent node when there is one. Otherwise it is placed
            // at the top level of the page container.
            if (args.ParentPageNode != null)
            {
                args.ParentPageNode.PageNodes.Add(convertDirectoryPage);
            }
            else
            {
                args.PageContainer.PageNodes.Add(convertDirectoryPage);
            }
            return true;
        }

        internal bool KeepSameDirectory
        {
            get
            {
                return this.keepSameDirectory;
            }
            set
            {
                this.keepSameDirectory = value;
            }
        }

        internal bool IncludeStructure
        {
            get
            {
                return this.includeStructure;
            }
            set
            {
                this.includeStructure = value;
            }
        }

        internal bool IncludeSubDirs
        {
            get
            {
                return this.includeSubDirs;
            }
            set
            {
                this.includeSubDirs = value;
            }
        }

        /// <summary>
        /// Carried along by CopyValuesTo and Clone, but never loaded or saved by ReadDefaults or
        /// WriteDefaults.
        /// </summary>
        public string CurrentDirectory
        {
            get
            {
                return this.currentDirectory;
            }
            set
            {
                this.currentDirectory = value;
            }
        }

        public string TargetDirectory
        {
            get
            {
                return this.targetDirectory;
            }
            set
            {
                this.targetDirectory = value;
            }
        }

        public Torvolio.PlugIns.Converter.FileHandling FileHandle
        {
            get
            {
                return this.fileHandle;
            }
            set
            {
                this.fileHandle = value;
            }
        }

        private bool includeStructure;

        private bool includeSubDirs;

        private bool keepSameDirectory = true;

        private string targetDirectory = string.Empty;

        private string currentDirectory = string.Empty;

        private Torvolio.PlugIns.Converter.FileHandling fileHandle = Torvolio.PlugIns.Converter.FileHandling.Ask;
    }
}
