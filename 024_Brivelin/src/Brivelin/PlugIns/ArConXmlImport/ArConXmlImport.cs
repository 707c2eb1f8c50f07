/*
 * Adds an XML import path to the host application. Initialize adds a File > Import menu entry and
 * an optional help entry, and registers a new IORegister that holds an ArConXmlLoader. It stores
 * the index of that register. The import handler later uses this index to build an open-file
 * dialog limited to that register's loaders. The handler passes a chosen .xml file to the loader
 * along with the active document. Initialize must run before either menu handler, since they read
 * ioRegistryIndex and helpFileName.
 */
using System;
using System.Text;
using ArConImport;

namespace Brivelin.PlugIns.ArConXmlImport
{
		public class ArConXmlImport : Torvolio.CyPlugIn.IPlugIn
	{
		public ArConXmlImport()
		{
		}

		public void Initialize(Torvolio.CyPlugIn.IPlugInHost plugInHost)
		{
			// add the menu entry
			Torvolio.CyCore.PlugIn.PlugInMenuEntry theMenuEntry = new Torvolio.CyCore.PlugIn.PlugInMenuEntry(this, ResourceHelper.GetString("mnuFileImport"), Torvolio.CyCore.PlugIn.MenuCategories.File, Torvolio.CyCore.PlugIn.SubMenuCategories.Import, new Torvolio.CyCore.PlugIn.MenuEntryEventHandler(mnuFileImport_Click));
			// The entry is enabled only while a document is available, because the click handler
			// loads into Application.ActiveDocument.
			theMenuEntry.Activate = Torvolio.CyCore.PlugIn.MenuEntryActivation.DocumentAvailable;
			plugInHost.MenuAddEntry(theMenuEntry); 

			helpFileName = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));
			// When no help file path is returned, the help entry is skipped, so mnuShowHelp_Click
			// is only wired up once helpFileName is set.
			if(helpFileName != null)
			{
				Torvolio.CyCore.PlugIn.PlugInMenuEntry menuHelp = new Torvolio.CyCore.PlugIn.PlugInMenuEntry(this, ResourceHelper.GetString("strPlugInName"), Torvolio.CyCore.PlugIn.MenuCategories.Help, Torvolio.CyCore.PlugIn.SubMenuCategories.PlugIns, new Torvolio.CyCore.PlugIn.MenuEntryEventHandler(mnuShowHelp_Click));
				plugInHost.MenuAddEntry(menuHelp); 
			}

			Torvolio.PrilaZo.IO.IORegister outregister = new Torvolio.PrilaZo.IO.IORegister(ResourceHelper.GetString("strXmlFileDescription"));
			outregister.Loaders.Add(new ArConXmlLoader());
			outregister.UpdateSupportedFileTypes ();

			// The returned index is the only link the click handler keeps to this register.
			ioRegistryIndex = Torvolio.PrilaZo.IO.IOManager.IORegistry.Add (outregister);
		}

		public void Dispose()
		{
		}

		public string Description 
		{ 
			get 
			{ 
				return pPlugInDescription; 
			} 
		}
		
		public string Author 
		{ 
			get 
			{ 
				return pAuthor; 
			} 
		}
		
		public string Name 
		{ 
			get 
			{ 
				return pPlugInName; 
			} 
		}
		public string Version 
		{ 
			get 
			{ 
				return pPlugInVersion; 
			} 
		}
		
		private void mnuFileImport_Click(Torvolio.CyCore.IView view, string command)
		{
			Torvolio.PrilaZo.IO.IORegister ioReg = Torvolio.PrilaZo.IO.IOManager.IORegistry[this.ioRegistryIndex];
			Torvolio.CyGUI.CyOpenFileDialog d = new Torvolio.CyGUI.CyOpenFileDialog(ioRegistryIndex, ioReg.Loaders);

			Torvolio.PrilaZo.IO.IORegister theDATRegister = Torvolio.PrilaZo.IO.IOManager.IORegistry[Torvolio.PrilaZo.IO.CyFileType.DAT];

			// set initial directory to be the user open path
			theDATRegister.DefaultPaths.GetDefaultPath();
			// The dialog starts in the DAT register's default path, not in a path of its own
			// register.
			d.InitialFolder = new Torvolio.PrilaZo.IO.FileSystemFolder(theDATRegister.DefaultPaths.GetDefaultPath());

			if(d.ShowDialog () != System.Windows.Forms.DialogResult.OK)
				return;

			// The extension is compared in lower case, so "FILE.XML" also passes; any other
			// extension returns silently.
			if(System.IO.Path.GetExtension(d.ChosenFile).ToLower() != ".xml")
				return;

			// The load runs only when the chosen loader is an ArConXmlLoader; otherwise nothing
			// happens.
			ArConXmlLoader xl = d.ChosenLoader as ArConXmlLoader;
			if (xl != null)
				xl.Load(d.ChosenFile, Torvolio.CyCore.Application.ActiveDocument);
		}

		private void mnuShowHelp_Click(Torvolio.CyCore.IView view, string command)
		{
			System.Windows.Forms.Help.ShowHelp (Torvolio.CyCore.Application.MDIForm, helpFileName, System.Windows.Forms.HelpNavigator.TableOfContents);
		}
		readonly string pPlugInDescription = ResourceHelper.GetString("strPlugInDescription");
		readonly string pAuthor = ResourceHelper.GetString("strPluginAuthor");
		readonly string pPlugInName = ResourceHelper.GetString("strPlugInName");
		/// <summary>
		/// The version is read from this assembly's metadata rather than from the string resources.
		/// </summary>
		readonly string pPlugInVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

		private int ioRegistryIndex = 0;
		private string helpFileName = null; // full path name of help file
	}
}
