using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Settings;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using CyUtil = Torvolio.PrilaZo;

namespace Torvolio.PlugIns.HtmlHelp
{
    public class HtmlHelpSettings : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region -> constructor: ----------------------------------------------------
        /// <summary>
        /// Initializes a new instance of the HtmlHelpSettings class.
        /// </summary>
        public HtmlHelpSettings()
        {
            this.displayHelpList = new List<CheckableHtmlHelpEntry>();
        }

        /// <summary>
        /// Initializes a new instance of the HtmlHelpSettings class.
        /// </summary>
        /// <remarks>
        /// Copy Constructor
        /// </remarks>
        public HtmlHelpSettings(HtmlHelpSettings source):base(source)
        {
            // This is a shallow copy: the new list holds the same entry instances as the source.
            this.displayHelpList = new List<CheckableHtmlHelpEntry>();
            this.displayHelpList.AddRange(source.displayHelpList);
            this.DialogLeft = source.DialogLeft;
            this.DialogTop = source.DialogTop;
            this.DialogWidth = source.DialogWidth;
            this.DialogHeight = source.DialogHeight;
        }
        #endregion

        #region -> attributes: -----------------------------------------------------
        private readonly List<CheckableHtmlHelpEntry> displayHelpList;

        public List<CheckableHtmlHelpEntry> DisplayHelpList => this.displayHelpList;
        
        /// <summary>
        /// Width of the help dialog.
        /// </summary>
        public int DialogWidth { get; set; } = 0;

        /// <summary>
        /// Height of the help dialog.
        /// </summary>
        public int DialogHeight { get; set; } = 0;

        /// <summary>
        /// Left position of the help dialog.
        /// </summary>
        public int DialogLeft { get; set; } = 0;

        /// <summary>
        /// Top position of the help dialog.
        /// </summary>
        public int DialogTop { get; set; } = 0;
        #endregion

        #region -> methods: --------------------------------------------------------
        /// <summary>
        /// Copies the values of the current CyDataObject to the specified
        /// CyDataObject. Used by derived classes to overload this
        /// method in order to copy their own data from one 
        /// object to another instance.
        /// </summary>
        /// <param name="destination">
        /// The object that receives the copy of the objects data.
        /// </param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            // Copying to itself returns early, which also stops InternalCopyTo from clearing the
            // list it is reading.
            if (destination == this)
            {
                return;
            }
            HtmlHelpSettings dest = destination as HtmlHelpSettings;
            if (dest == null)
            {
                return;
            }
            this.InternalCopyTo(dest);
        }

        /// <summary>
        /// This method is called to add the settings page of this 
        /// object to the collection of dialog pages.
        /// </summary>
        /// <param name="args">
        /// A <see cref="CyDialogPageArgs"/> object.
        /// </param>
        /// <returns>
        /// True after including dialog pages to its collection, otherwise false.
        /// </returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
            {
                return false;
            }
            // The page is created pre-initialised so that its controls are built only when it is
            // displayed.
            HtmlHelpSettingsPage page = new HtmlHelpSettingsPage(true);
            page.SetDataReference(this);
            page.ListImage = CyCore.ResourceHelper.LoadBitmap("imgHtmlHelpSettingsPage");
            page.TreeImage = CyCore.ResourceHelper.LoadBitmap("btnEditingToolbar");
            if (args.ParentPageNode != null)
            {
                args.ParentPageNode.PageNodes.Add(page);
            }
            else
            {
                args.PageContainer.PageNodes.Add(page);
            }
            return true;
        }

        /// <summary>
        /// Reads setting values for displaying dialogs from persisted
        /// configuration settings.
        /// </summary>
        /// <param name="eventArgs">
        /// An instance of <see cref="CyDialogDefaultsEventArgs"/> 
        /// which holds the configuration category to read from.
        /// </param>
        /// <returns>
        /// True after reading the defaults successfully, 
        /// otherwise false.
        /// </returns>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                return false;
            }
            int i = 0;
            
            // use type subtype
            CyConfigOption option = category.Options[
                string.Format("ToolType{0}{1}", CyConfig.DefaultTypeSubTypeSeparator, i)];

            // The stored list is cleared only when at least one "ToolType" option exists, so empty
            // config keeps the current list.
            if (option != null && option.Value != null)
            {
                this.displayHelpList.Clear();
            }
            
            // This reads options "ToolType" plus the separator plus 0, 1, 2 and so on until the
            // first gap. Each id is added to the list with its "ToolState" as checked state.
            while(option != null && option.Value != null)
            {
                try
                {
                    string id = null;
                    try
                    {
                        id = category.GetValue<string>(string.Format("ToolType{0}{1}",
                            CyConfig.DefaultTypeSubTypeSeparator, i), string.Empty);
                        this.displayHelpList.Add(new CheckableHtmlHelpEntry(id, null, null, null,
                            category.GetValue<bool>(string.Format("ToolState{0}{1}",
                            CyConfig.DefaultTypeSubTypeSeparator, i), false), null));
                    }
                    catch(System.Exception e)
                    {
                        CyUtil.Logging.Log(this, "ReadDefaults", e, LoggingType.Error);
                    }
                }
                finally
                {
                    // select next type in enumeration and reset condition
                    option = category.Options[string.Format("ToolType{0}{1}", 
                    CyConfig.DefaultTypeSubTypeSeparator, ++i)];
                }
            }                 
            
            // read dialog properties
            DialogLeft = category.GetValue<int>("DialogLeft", 0);
            DialogTop = category.GetValue<int>("DialogTop", 0);
            DialogWidth = category.GetValue<int>("DialogWidth", 
                652);
            DialogHeight = category.GetValue<int>("DialogHeight", 
                384);
            return true;
        }

        /// <summary>
        /// Writes setting values for displaying 
        /// dialogs to persisted configuration settings.
        /// </summary>
        /// <param name="eventArgs">
        /// An instance of <see cref="CyDialogDefaultsEventArgs"/> 
        /// which holds the configuration category to write to.
        /// </param>
        /// <returns>
        /// True after write the defaults successfully, 
        /// otherwise false.
        /// </returns>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                return false;
            }

            // erase all saved options
            category.Options.Clear();

            int i = 0;
            // search all saved category types
            foreach(CheckableHtmlHelpEntry entry in this.displayHelpList)
            {
                // use subtype
                CyConfigOption option = category.Options[
                    $"ToolType{CyConfig.DefaultTypeSubTypeSeparator}{i}", true];

                if (option != null)
                {
                    option.Value = entry.Id;
                    category.SetValue(string.Format("ToolState{0}{1}", 
                        CyConfig.DefaultTypeSubTypeSeparator, i), entry.Checked);
                    // The index only advances for options that were written, so the numbering
                    // stays gap-free for ReadDefaults.
                    i++;
                }
            }

            // save dialog properties
            category.SetValue("DialogLeft", DialogLeft);
            category.SetValue("DialogTop", DialogTop);
            category.SetValue("DialogWidth", DialogWidth);
            category.SetValue("DialogHeight", DialogHeight);
            
            // write changes
            return ((CyConfigBase)category).Configuration.PersistChanges();
        }

        /// <summary>
        /// Returns a copy of the current settings object.
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            return new HtmlHelpSettings(this);
        }

        /// <summary>
        /// Copies the list of help entries to the given settings object.
        /// </summary>
        private void InternalCopyTo(HtmlHelpSettings destination)
        {
            // The destination ends up sharing the entry instances, not holding copies of them.
            destination.displayHelpList.Clear();
            foreach(CheckableHtmlHelpEntry type in this.displayHelpList)
            {
                destination.displayHelpList.Add(type);
            }
        }
        #endregion
    }
}
