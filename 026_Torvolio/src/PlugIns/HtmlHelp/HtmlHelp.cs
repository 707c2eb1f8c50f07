/*
 * Loads help entries from a configuration file, shows them as a tree in a toolbox panel and opens
 * a help dialog when the application raises a help request. Initialize first checks the video
 * adapters. It then reads the configuration: an external file if one exists, otherwise the
 * embedded one. Each category is parsed recursively into the static Entries list, and only after
 * that is HtmlHelpOverviewControl created, which reads that list. A request is matched by button
 * id anywhere in the entry tree. It can be suppressed by a stored message state or, for one
 * button, when no 3D view is open. GetBrowserVersion and GetEmbVersion derive numbers from
 * registry values.
 */
using System;
using System.Reflection;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Management;
using System.Security.Policy;
using System.Windows.Forms;

using Microsoft.Win32;

using Torvolio.CyCore;
using Torvolio.CyGUI.Base;

using Torvolio.CyCore.PlugIn;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Windows.Forms;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.HtmlHelp 
{
    /// <summary>
    /// Erweiterung für die Benutzeroberfläche um HTML-Hilfeanzeigen.
    /// </summary>
    public class HtmlHelp : IPlugIn, IStartupPlugIn 
    {
        #region private vars: --------------------------------------------------
        // changes if a nvidia graphics driver is available
        bool _containsNvidia = false;

        /// <summary>
        /// Created in Initialize only after Entries is filled, because its constructor builds its
        /// tree from that static list.
        /// </summary>
        private HtmlHelpOverviewControl _overviewControl;

        /// <summary>
        /// Verzeichnis der Konfigurationsdatei, in dem die Bilder der Einträge liegen.
        /// </summary>
        internal static string HomeFilepath;

        /// <summary>
        /// Attribute, die das IPlugIn beschreiben.
        /// </summary>
        private readonly string _name = 
            Resources.Strings.strPlugInName;
        
        /// <summary>
        /// Attribute, die das IPlugIn beschreiben.
        /// </summary>
        private readonly string _description = 
            Resources.Strings.strPlugInDescription;
        
        /// <summary>
        /// Attribute, die das IPlugIn beschreiben.
        /// </summary>
        private readonly string _author = 
            Resources.Strings.strPlugInAuthor;

        /// <summary>
        /// Attribute, die das IPlugIn beschreiben.
        /// </summary>
        private readonly string _version = 
            Assembly.GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// Key under which Initialize registers the minimize info message.
        /// </summary>
        private const string _ShowMinimizeInfo = 
            "Torvolio.PlugIns.HtmlHelp.ShowMinimizeInfo";

        private static ImageList _imageList = new ImageList();

        /// <summary>
        /// Die geladenen Hilfeeinträge.
        /// </summary>
        internal static readonly List<CheckableHtmlHelpEntry> Entries = 
            new List<CheckableHtmlHelpEntry>();

        /// <summary>
        /// Die Einstellungen des Hilfedialogs.
        /// </summary>
        internal static HtmlHelpSettings Settings = new HtmlHelpSettings();
        #endregion

        #region constructor/destructor: ----------------------------------------
        /// <summary>
        /// Konstruktor des IPlugIn HtmlHelp ohne Parameter.
        /// </summary>
        public HtmlHelp()
        {
            // Pixels in Magenta are treated as transparent in the shared image list, which is
            // emptied each time an instance is built.
            _imageList.TransparentColor = Color.Magenta;
            _imageList.Images.Clear();

            // The subscription happens in the constructor. A request raised before Initialize has
            // filled Entries therefore finds no entry and shows nothing.
            Application.HtmlHelpRequest += HandleHelpRequest;
        }
        #endregion

        #region private methods: -----------------------------------------------
        private void HandleHelpRequest(HtmlHelpEventHandlerArgs args)
        {
            CheckableHtmlHelpEntry entry = null;
            // Looks the request id up among the entries' ButtonId values, not their Id values.
            if (GetEntryById(args.Id, Entries, ref entry))
            {
                // Checked holds the entry's Hideable value. A hideable entry whose message state
                // was turned off is not shown. Because of the && order, non-hideable entries never
                // read MessageStates. Only hideable entries registered a message under their id in
                // Parse.
                if (entry.Checked && !Application.Settings.Message.MessageStates[entry.Id])
                {
                    return;
                }
                var showMinimizeInfoInMessageBox = entry.Checked;
                // This button needs at least one 3D view in the active document. Without an active
                // document the count stays 0 and nothing is shown.
                if (entry.ButtonId == "New3DView")
                {
                    int numberOfOpen3dViews = 0;
                    if (Application.ActiveDocument != null)
                    {
                        foreach (var view in Application.ActiveDocument.Views)
                        {
                            if (view.ViewMap is Torvolio.CyCore.ViewMap3D)
                            {
                                // The count becomes 1 at the first 3D view, so the loop stops
                                // there. Only whether such a view exists matters.
                                if (++numberOfOpen3dViews > 0)
                                {
                                    break;
                                }
                            }
                        }
                    }
                    if (numberOfOpen3dViews < 1)
                    {
                        return; //do not show anything
                    }
                }
                HtmlHelpDialog promptForm = new HtmlHelpDialog();
                // Prompt returns false when the link is not absolute or setup failed, and the
                // dialog is then never shown. Show is non-modal and owned by the MDI form.
                if (promptForm.Prompt(entry, showMinimizeInfoInMessageBox))
                {
                    promptForm.Show(Application.MDIForm);
                }
            }            
        }

        /// <summary>
        /// Depth-first search in list order. Each entry is tested before its own sub-entries, and
        /// the first match wins. Example: for A (button "X") with child B (button "Y"), the id "Y"
        /// misses A, recurses into A's sub-entries, matches B and returns true.
        /// </summary>
        private bool GetEntryById(
            string id, List<CheckableHtmlHelpEntry> entries, ref CheckableHtmlHelpEntry foundEntry)
        {
            foreach (var entry in entries)
            {
                if (entry.ButtonId == id)
                {
                    foundEntry = entry;
                    return true;
                }
                if (GetEntryById(id, entry.SubEntries, ref foundEntry))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Initialisierungs als Voraussetzung für andere Objekmethoden dieser Klasse.
        /// </summary>
        /// <param name="plugInHost"></param>
        public void Initialize(IPlugInHost plugInHost)
        {
            //if no nvidia driver is installed, do not show
            var mos = new System.Management.ManagementObjectSearcher("SELECT * FROM Win32_VideoController");
            // A Description property with a null value is skipped and does not count as a match.
            foreach (var query in mos.Get())
            {
                // Scans every property of each video controller for a Description that contains
                // "nvidia" in any letter case.
                foreach (PropertyData pd in ((ManagementObject)query).Properties)
                    {
                        if (pd.Name == "Description" && pd.Value != null && pd.Value.ToString().ToLower().Contains("nvidia"))
                        {
                            _containsNvidia = true;
                            // Leaves only the property loop. The remaining controllers are still
                            // queried, but the flag stays true.
                            break;
                        }
                    }                
            }

            // get config file that will be loaded
            string configFilePath = System.IO.Path.Combine(
                GlobalConfig.AppCulturePath, 
                Resources.Strings.strHtmlHelpFilename + 
                    CyConfig.DefaultConfigExtension);
            CyConfig config = null;
            // A file in the culture folder takes precedence. Otherwise the configuration embedded
            // as a resource is used.
            if (System.IO.File.Exists(configFilePath))
            {
                config = new CyConfig(configFilePath);
            }
            else // use default internal config
            {
                config = new CyConfig(Resources.Strings.strHtmlHelpFilename, false, CyConfigStorageType.EmbeddedResource);
            }

            // Must be set before the categories are parsed, because Parse looks up entry images in
            // this folder. Path.Combine returns config.FullPath unchanged when that path is
            // rooted.
            HomeFilepath = System.IO.Path.Combine(GlobalConfig.AppDataPath, config.FullPath);

            // load config file into entrylist
            foreach (CyConfigCategory category in config.Categories)
            {
                // Parse returns null for filtered or failed categories, and those are left out of
                // Entries.
                CheckableHtmlHelpEntry entry = Parse(category);
                if (entry != null) 
                {
                    Entries.Add(entry);
                }
            }

            // use built-in localized caption    
            _overviewControl = new HtmlHelpOverviewControl();

            // Toolbox item made of the overview tree, the localized "Help" caption and a 16-pixel
            // icon.
            ToolboxItemData toolboxItem = new ToolboxItemData(
                _overviewControl, 
                Resources.Strings.strHelp, 
                Resources.Images.imgHelp16);
          
            Application.MDIParent.AddToolboxItem(toolboxItem);

            // Fills the static Settings, which HtmlHelpDialog later uses for its window bounds.
            Settings.ReadDefaults(new CyDialogDefaultsEventArgs(Settings, true));

            SetBrowserEmulation();

            Application.RegisterAppMessage(
                _ShowMinimizeInfo, Resources.Strings.strMinimizeInfo, true);
        }

        /// <summary>
        /// Parse the config category into a displayable entry.
        /// </summary>
        /// <param name="category"></param>
        /// <returns></returns>
        private CheckableHtmlHelpEntry Parse(CyConfigCategory category)
        {
            CheckableHtmlHelpEntry entry = null;
            try
            {
                string id = category.ItemName;
                // The id check ignores letter case. Entries with "nvidia" in their id are dropped
                // when no such adapter was found, and so are all their subcategories, because the
                // check returns before the recursion.
                if (id.ToLower().Contains("nvidia") && !_containsNvidia)
                {
                    return null;
                }

                string link = category.GetValue("Link", string.Empty);
                string name = category.GetValue("Name", string.Empty);
                // Hideable defaults to true when missing. It becomes the entry's checked state and
                // decides whether a message is registered under the id with InfoText.
                bool hideable = category.GetValue("Hideable", true);
                string image = category.GetValue("Image", string.Empty);
                string buttonId = category.GetValue("ButtonId", string.Empty);
                string infoText = category.GetValue("InfoText", string.Empty);

                Image img;
                // The Image value is a file name without extension. An entry with no Image value
                // looks for a file named just ".png".
                if (System.IO.File.Exists(System.IO.Path.Combine(HomeFilepath, image + ".png")))
                {
                    img = Image.FromFile(
                        System.IO.Path.Combine(
                            HomeFilepath, 
                            image + ".png"));
                }
                else
                {
                    // A blank 16 by 16 bitmap replaces a missing file, so every parsed entry has
                    // an image.
                    img = new Bitmap(16, 16);
                }

                if (hideable)
                {
                    Application.RegisterAppMessage(id, infoText, true);
                }

                // create the entry
                entry = new CheckableHtmlHelpEntry(id, link, name, img, hideable, buttonId);

                // try to parse subcategories of the record
                foreach(CyConfigCategory subCategory in category.Categories)
                {
                    // The same filtering and failure handling apply to each subcategory on its
                    // own. A null result leaves that branch out.
                    CheckableHtmlHelpEntry subEntry = Parse(subCategory);
                    if (subEntry != null)
                    {
                        entry.SubEntries.Add(subEntry);
                    }
                }
            }
            catch
            {
            }
            // An exception thrown before the entry is built returns null, which drops the
            // category. One thrown afterwards returns the entry with the sub-entries added so far.
            return entry;
        }

        /// <summary>
        /// Führt die anwendungsdefinierten Aufgaben aus, die mit dem Freigeben, Zurückgeben
        /// oder Zurücksetzen von nicht verwalteten Ressourcen zusammenhängen.
        /// </summary>
        public void Dispose()
        {
        }
        #endregion

        #region public properties: ---------------------------------------------
        /// <summary>
        /// Liefert die Beschreibung des IPlugIn zurück.
        /// </summary>
        public string Description => _description;

        /// <summary>
        /// Liefert den Autor des IPlugIn zurück.
        /// </summary>
        public string Author => _author;

        /// <summary>
        /// Liefert den Namen des IPlugIn zurück.
        /// </summary>
        public string Name => _name;

        /// <summary>
        /// Liefert die Version des IPlugIn zurück.
        /// </summary>
        public string Version => _version;
        #endregion

        private void SetBrowserEmulation()
        {
        }

        public static int GetEmbVersion()
        {
            // The mapping traces as follows: version 11 gives 11001, 9 gives 9999, 8 gives 8888,
            // and 7 or less, including 0 when nothing was found, gives 7000.
            int browserVersion = GetBrowserVersion();

            if (browserVersion > 9)
            {
                return browserVersion * 1000 + 1;
            }
            if (browserVersion > 7)
            {
                return browserVersion * 1111;
            }
            return 7000;
        }
        
        /// <summary>
        /// Returns the highest major version found among four registry values, or 0 if none of them
        /// parses.
        /// </summary>
        public static int GetBrowserVersion()
        {
            var objWebBrowser = "HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Internet Explorer";

	        string[] values = {"svcVersion", "svcUpdateVersion", "Version", "W2kVersion"};
	        int maxVersion = 0;

	        for(int i = 0; i < values.Length; i++)
	        {
		        // A missing value yields the default "0", which adds nothing to the maximum.
		        string strMajorVersion = Convert.ToString(Registry.GetValue(objWebBrowser, values[i], "0"));

		        if (strMajorVersion != null)
		        {
			        // Keeps the text before the first dot, so "11.0.1" becomes "11". Because index
			        // must be above 0, a leading dot leaves the text as it is, and TryParse then
			        // rejects it.
			        int index = strMajorVersion.IndexOf('.');
			        if (index > 0)
			        {
				        strMajorVersion = strMajorVersion.Substring(0, index);
			        }

			        int majorVersion = 0;
			        // Values that do not parse as integers are skipped, not treated as errors.
			        if (Int32.TryParse(strMajorVersion, out majorVersion))
			        {
				        maxVersion = Math.Max(maxVersion, majorVersion);
			        }
		        }
	        }

	        return maxVersion;
        }
        #region -> IStartupPlugIn Member: --------------------------------------
        public void OnStartup()
        {
        }

        /// <summary>
        /// Liefert oder legt einen Wert zurück oder fest, der angibt, 
        /// ob der PlugIn angezeigt wird bzw. angezeigt werden soll.
        /// </summary>
        public bool ShowOnStartup => false;
        #endregion
    }
    
    /// <summary>
    /// Toolbox panel that lists HtmlHelp.Entries as a fully expanded tree. A double-click or the
    /// context menu opens the selected entry's help dialog without the hide checkbox.
    /// </summary>
    public class HtmlHelpOverviewControl : UserControl
    {
        #region private vars -------------------------------------------------------
        /// <summary>
        /// Erforderlich für die Designerunterstützung.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Zeigt die Hilfethemen als Baum an.
        /// </summary>
        private TreeView treeViewHelpThemes;

        private ContextMenuStrip contextMenuShowHelp;
        
        private ToolStripMenuItem mnuEntryShowHelp;
        #endregion

        #region constructor/destructor: --------------------------------------------
        /// <summary>
        /// Konstruktor des HtmlHelpOverviewControl.
        /// </summary>
        public HtmlHelpOverviewControl() 
        {
            // Reads the static entry list once at construction, so it shows only entries that were
            // loaded before it was created. Exceptions are swallowed, and the finally block still
            // closes VersionResources and expands the tree.
            try
            {
                VersionResources.ReadOpen();
                InitializeComponent();

                // Gets a fresh image list that Parse fills in tree order.
                treeViewHelpThemes.ImageList = new ImageList();
                for (int i = 0; i < HtmlHelp.Entries.Count; i++)
                {
                    CheckableHtmlHelpEntry entry = HtmlHelp.Entries[i];

                    // add records to the base node
                    treeViewHelpThemes.Nodes.Add(Parse(entry));
                }

            } 
            catch
            {
            }
            finally
            {
                VersionResources.ReadClose();
                treeViewHelpThemes.ExpandAll();
            }
        }

        /// <summary>
        /// Builds the node and its subtree recursively. The Tag keeps the entry so that
        /// OpenHelpEntry can get it back from the selected node.
        /// </summary>
        private TreeNode Parse(CheckableHtmlHelpEntry entry)
        {
            TreeNode result = new TreeNode();
            result.Text = entry.Name;
            result.Name = entry.Id;
            result.Tag = entry;

            if (entry.Image != null)
            {
                treeViewHelpThemes.ImageList.Images.Add(entry.Image);
                // The new image was just appended, so its index is Count - 1. Example: the third
                // image added gets index 2. Each entry appends its own copy, even when images
                // repeat.
                result.ImageIndex = 
                    (treeViewHelpThemes.ImageList.Images.Count - 1);
                result.SelectedImageIndex = result.ImageIndex;
            }
            foreach(CheckableHtmlHelpEntry subEntry in entry.SubEntries)
            {
                result.Nodes.Add(Parse(subEntry));
            }
            return result;
        }

        private void OpenHelpEntry()
        {
            // The null-conditional operator covers the case where no node is selected. Nodes
            // without an entry Tag are ignored.
            if (treeViewHelpThemes.SelectedNode?.Tag is 
                CheckableHtmlHelpEntry)
            {
                CheckableHtmlHelpEntry entry = 
                    (treeViewHelpThemes.SelectedNode.Tag as 
                    CheckableHtmlHelpEntry);
                HtmlHelpDialog promptForm = new HtmlHelpDialog();
                // Passing false hides the checkbox for help opened from the tree.
                if (promptForm.Prompt(entry, false))
                {
                    promptForm.Show(Application.MDIForm);
                }
            }
        }

        /// <summary>
        /// Handler for treeViewHelpThemes.DoubleClick.
        /// </summary>
        private void treeViewHelpThemes_DoubleClick(object sender,EventArgs e)
        {
            OpenHelpEntry();
        }

        /// <summary>
        /// Bereinigen aller verwendeten Ressourcen.
        /// </summary>
        /// <param name="disposing">
        /// True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region -> Form helper methods: --------------------------------------------
        #region -> Windows Form Designer generated code: ---------------------
        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
        this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources =
            new System.ComponentModel.ComponentResourceManager(typeof(HtmlHelpOverviewControl));
            this.treeViewHelpThemes = new TreeView();
            this.contextMenuShowHelp = new ContextMenuStrip(this.components);
            this.mnuEntryShowHelp = new ToolStripMenuItem();
            this.contextMenuShowHelp.SuspendLayout();
            this.SuspendLayout();
            // 
            // treeViewHelpThemes
            // 
            this.treeViewHelpThemes.ContextMenuStrip = this.contextMenuShowHelp;
            resources.ApplyResources(this.treeViewHelpThemes, "treeViewHelpThemes");
            this.treeViewHelpThemes.Name = "treeViewHelpThemes";
            this.treeViewHelpThemes.DoubleClick += 
                new System.EventHandler(this.treeViewHelpThemes_DoubleClick);
            // 
            // contextMenuShowHelp
            // 
            this.contextMenuShowHelp.Items.AddRange(
                new System.Windows.Forms.ToolStripItem[] {
            this.mnuEntryShowHelp});
            this.contextMenuShowHelp.Name = "contextMenuShowHelp";
            resources.ApplyResources(this.contextMenuShowHelp, "contextMenuShowHelp");
            // 
            // mnuEntryShowHelp
            // 
            this.mnuEntryShowHelp.Name = "mnuEntryShowHelp";
            resources.ApplyResources(this.mnuEntryShowHelp, "mnuEntryShowHelp");
            this.mnuEntryShowHelp.Click +=
                new System.EventHandler(this.mnuEntryShowHelp_Handler);
            // 
            // HtmlHelpOverviewControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.treeViewHelpThemes);
            this.Name = "HtmlHelpOverviewControl";
            this.contextMenuShowHelp.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        
        #region -> Event handlers: -------------------------------------------------
        /// <summary>
        /// Handler for mnuEntryShowHelp.Click.
        /// </summary>
        private void mnuEntryShowHelp_Handler(object sender,EventArgs e)
        {
            OpenHelpEntry();
        }
            #endregion
        #endregion
        #endregion
        #endregion
    }
}
