using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyPlugIn;
using Torvolio.CyCore;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.PlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Licensing;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.AcpLoader
{
    /// <summary>
    /// Registers the loaders for the project and scene file types, adds a Help menu entry, and
    /// reports licence data to the host.
    /// </summary>
    public class AcpLoader : IPlugIn, ILicenseComponent
    {
        private string helpFilePath;
        private const string AppID = "AcpLoader";

        #region IPlugIn Members

        /// <summary>
        /// This method will be called by the host after the plugin library is loaded.
        /// </summary>
        public void Initialize(IPlugInHost plugInHost)
        {
            // check if the host is CyArch
            if(!Application.AppGuid.Equals(new Guid("{E0F331B8-49D4-40a5-9260-C1D813E82CE9}")))
            {
                // stop loading, if the host is wrong
                throw new InvalidHostAppException();
            }

            // create a project loader
            IOManager.IORegistry[CyFileType.Archicad].Loaders.Add(new AcpDocumentLoader());
            // Both loaders are only added after the host check passes. A wrong host throws first,
            // so it gets no loaders and no menu entry.
            IOManager.IORegistry[CyFileType.ArchicadScene].Loaders.Add(new AcoSceneNodeLoader());

            // create a help menu entry
            helpFilePath = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));
            // With no help file path, no Help entry is added, so plugInMenuEntry_Help only runs
            // with a non-null path.
            if(helpFilePath != null)
            {
                PlugInMenuEntry meHelp = new PlugInMenuEntry(
                    this, //owner
                    ResourceHelper.GetString("strPlugInName"), //caption
                    MenuCategories.Help, //submenu category
                    SubMenuCategories.PlugInAbout, //submenu category
                    new MenuEntryEventHandler(plugInMenuEntry_Help), //event handler
                    -1,
                    null
                    );
                plugInHost.MenuAddEntry(meHelp);
            }
        }
        public void Dispose()
        {
            // will be called if the host unloads the plugin dll
        }

        /// <summary>
        /// plugin library name
        /// </summary>
        public string Name
        {
            get{ return name; }
        }
        /// <summary>
        /// These resource strings are read once, when the instance is constructed.
        /// </summary>
        private readonly string name = ResourceHelper.GetString("strPlugInName");

        /// <summary>
        /// plugin library description
        /// </summary>
        public string Description
        {
            get{ return description; }
        }
        private readonly string description = ResourceHelper.GetString("strPlugInDescription");

        /// <summary>
        /// plugin library author
        /// </summary>
        public string Author
        {
            get{ return author; }
        }
        private readonly string author = ResourceHelper.GetString("strPlugInAuthor");

        /// <summary>
        /// plugin library version
        /// </summary>
        public string Version
        {
            get{ return version; }
        }
        /// <summary>
        /// This is the version of the assembly holding this plug-in, not the host's version.
        /// </summary>
        private readonly string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

        #endregion

        /// <summary>
        /// handles the click event of the 'Help' menu entry
        /// </summary>
        private void plugInMenuEntry_Help(
            IView activeView, //the active view -> could be null
            string strCommand //the user typed unknown command
            )
        {
            Help.ShowHelp(
                Application.MDIForm, 
                helpFilePath, 
                HelpNavigator.TableOfContents);
        }

        #region ILicenseComponent Members

        /// <summary>
        /// The same identifier is used for both the trial-days query and the expiry query.
        /// </summary>
        private static readonly Guid uidLic = new Guid("{0B37D298-E9D6-487F-AA1D-EE952C5656F2}");

        public string ApplicationID
        {
            get { return AppID; }
        }

        public bool IsLicensed
        {
            get { return true; }
        }

        public int TrialDaysLeft
        {
            get { return LicenseHelper.TrialDaysLeft(uidLic); }
        }

        public bool TrialExpired
        {
            get { return LicenseHelper.HasExpired(uidLic); }
        }

        /// <summary>
        /// Maps the boolean result to 1 when the licence was added and 0 otherwise.
        /// </summary>
        public int ReadLicenseFile(string path)
        {
            if (!LicenseHelper.AddLicense(path, AppID))
                return 0;

            return 1;
        }

        #endregion
    }
}
