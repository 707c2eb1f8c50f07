using System;

using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Localizing;
using Torvolio.PlugIns.Converter.Base;

namespace Torvolio.PlugIns.Converter.Online3DObjects
{
    /// <summary>
    /// <see cref="ICyDialogDefaultsProvider" /> implementation.
    /// </summary>
    public class Object3DWebSettings: CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region public properties

        /// <summary>
        /// Links where 3D objects can be downloaded from.
        /// </summary>
        internal PathList SavedLinks { get; } = [];

        /// <summary>
        /// Local links where 3D objects can be collected from.
        /// </summary>
        internal PathList LocalPaths { get; } = [];

        /// <summary>
        /// Width of settings dialog.
        /// </summary>
        public int DialogWidth { get; set; }

        /// <summary>
        /// Height of settings dialog.
        /// </summary>
        public int DialogHeight { get; set; }

        /// <summary>
        /// Left position on screen of settings dialog.
        /// </summary>
        public int DialogLeft { get; set; }

        /// <summary>
        /// Top position on screen of settings dialog.
        /// </summary>
        public int DialogTop { get; set; }

        #endregion

        #region Constructors

        /// <summary>
        /// Create new Instance.
        /// </summary>
        /// <param name="savedLinks">A list of links where 3D objects can be downloaded from.</param>
        /// <param name="localPaths">A list of local links where 3D objects can be downloaded from.</param>
        public Object3DWebSettings(PathList savedLinks, PathList localPaths = null)
        {
            SavedLinks = savedLinks;
            // LocalPaths is replaced with null when no list is passed, so callers must handle a
            // null value here.
            LocalPaths = localPaths;
        }

        public Object3DWebSettings(Object3DWebSettings source): base(source)
        {
            // Only SavedLinks are copied; dialog size, position and LocalPaths come from the base
            // constructor or stay at their defaults.
            source.CopyValues(this);
        }

        #endregion

        #region public methods

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException(nameof(destination));

            // Copying onto itself is skipped because CopyValues clears the destination list before
            // reading from it.
            if (destination == this)
                return;

            // Destinations of another type are ignored without error.
            if (destination is not Object3DWebSettings destinationObj)
                return;

            CopyValues(destinationObj);
        }

        /// <summary>
        /// A method to create dialog pages and add these page as child page to the parent Node.
        /// </summary>
        /// <param name="args">The arguments.</param>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
                return false;

            var dialogPage = new Object3DWebSettingsPage(true);
            dialogPage.SetDataReference(this);

            dialogPage.ListImage = ResourceHelper.LoadBitmap("imgEditLinks32");
            dialogPage.TreeImage = ResourceHelper.LoadBitmap("imgEditLinks16");
            // add the page to the list
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(dialogPage);
            else
                args.PageContainer.PageNodes.Add(dialogPage);
            return true;
        }

        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory config = eventArgs.ConfigCategory;
            if (config == null)
                return false;

            // Defaults apply when the configuration has no stored value: origin position and a 652
            // by 384 dialog.
            DialogLeft = config.GetValue("DialogLeft", 0);
            DialogTop = config.GetValue("DialogTop", 0);
            DialogWidth = config.GetValue("DialogWidth", 652);
            DialogHeight = config.GetValue("DialogHeight", 384);
            return true;
        }

        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;
            // Existing options are cleared first so only the four dialog values remain in this
            // category.
            category.Options.Clear();
            category.SetValue("DialogLeft", DialogLeft);
            category.SetValue("DialogTop", DialogTop);
            category.SetValue("DialogWidth", DialogWidth);
            category.SetValue("DialogHeight", DialogHeight);

            // The result reports whether the configuration could be persisted, not only that the
            // values were set.
            return category.Configuration.PersistChanges();
        }

        #endregion

        public override object Clone()
        {
            return new Object3DWebSettings(this);
        }

        /// <summary>
        /// Copies directly the values from this instance to the destination class from type <see cref="Object3DWebSettings" />.
        /// </summary>
        private void CopyValues(Object3DWebSettings destination)
        {
            // Each item is copied into a new PathListItem, so edits to the destination do not
            // change this instance's links.
            destination.SavedLinks.Clear();
            foreach (var element in SavedLinks)
            {
                destination.SavedLinks.Add(new PathListItem(element));
            }
        }

        /// <summary>
        /// Writes the saved links to the link configuration file.
        /// </summary>
        internal void SaveLinksToConfig()
        {
            CyConfig config;
            // The file lives in the local user storage folder, named by a resource string plus the
            // default configuration extension.
            string configPath = System.IO.Path.Combine(GlobalConfig.GetLocalStoragePath(CyConfigStorageType.LocalUser, true), ResourceHelper.GetString("strLinkFilename") + CyConfig.DefaultConfigExtension);
            if (System.IO.File.Exists(configPath))
                config = new CyConfig(configPath);
            else
                config = new CyConfig(ResourceHelper.GetString("strLinkFilename"), false, CyConfigStorageType.Custom);

            // All categories are dropped so links deleted in the dialog do not survive in the
            // file.
            config.Categories.Clear();
            config.Path = configPath;
            foreach (PathListItem link in SavedLinks)
            {
                // Each link becomes one category named by its WebId, so duplicate WebIds would
                // give categories with the same name.
                var category = new CyConfigCategory(link.WebId.ToString());
                category.SetValue("Id", link.WebId);
                category.SetValue("Link", link.Path);
                category.SetValue("Name", link.UserName);
                config.Categories.Add(category);
            }
            config.PersistChanges();
        }
    }
}
