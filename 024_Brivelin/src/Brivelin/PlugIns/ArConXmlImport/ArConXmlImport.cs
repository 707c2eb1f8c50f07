using System;
using System.Text;
using ArConImport;

namespace Brivelin.PlugIns.ArConXmlImport
{
		/// <summary>
		/// Plug-in entry type: the host calls Initialize once, then reads the descriptive
		/// properties.
		/// </summary>
		public class ArConXmlImport : Brivelin.CyPlugIn.IPlugIn
	{
		public ArConXmlImport()
		{
		}

		/// <summary>
		/// Registers the import menu entry, an optional help entry and the XML loader with the IO
		/// registry.
		/// </summary>
		public void Initialize(Brivelin.CyPlugIn.IPlugInHost plugInHost)
		{
			// add the menu entry
			Brivelin.CyCore.PlugIn.PlugInMenuEntry theMenuEntry = new Brivelin.CyCore.PlugIn.PlugInMenuEntry(this, ResourceHelper.GetString("mnuFileImport"), Brivelin.CyCore.PlugIn.MenuCategories.File, Brivelin.CyCore.PlugIn.SubMenuCategories.Import, new Brivelin.CyCore.PlugIn.MenuEntryEventHandler(mnuFileImport_Click));
			// The import entry is enabled only while a document is open, since loading targets the
			// active document.
			theMenuEntry.Activate = Brivelin.CyCore.PlugIn.MenuEntryActivation.DocumentAvailable;
			plugInHost.MenuAddEntry(theMenuEntry); 

			helpFileName = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));
			// The help entry is added only when the host resolves a help file path.
			if(helpFileName != null)
			{
				Brivelin.CyCore.PlugIn.PlugInMenuEntry menuHelp = new Brivelin.CyCore.PlugIn.PlugInMenuEntry(this, ResourceHelper.GetString("strPlugInName"), Brivelin.CyCore.PlugIn.MenuCategories.Help, Brivelin.CyCore.PlugIn.SubMenuCategories.PlugIns, new Brivelin.CyCore.PlugIn.MenuEntryEventHandler(mnuShowHelp_Click));
				plugInHost.MenuAddEntry(menuHelp); 
			}

			Brivelin.PrilaZo.IO.IORegister outregister = new Brivelin.PrilaZo.IO.IORegister(ResourceHelper.GetString("strXmlFileDescription"));
			outregister.Loaders.Add(new ArConXmlLoader());
			outregister.UpdateSupportedFileTypes ();

			// The returned index is kept so the click handler can find this register again.
			ioRegistryIndex = Brivelin.PrilaZo.IO.IOManager.IORegistry.Add (outregister);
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
		
		private void mnuFileImport_Click(Brivelin.CyCore.IView view)
		{
			Brivelin.PrilaZo.IO.IORegister ioReg = Brivelin.PrilaZo.IO.IOManager.IORegistry[this.ioRegistryIndex];
			Brivelin.CyGUI.CyOpenFileDialog d = new Brivelin.CyGUI.CyOpenFileDialog(ioRegistryIndex, ioReg.Loaders);

			// The initial folder comes from the DAT register's default paths, not from this
			// plug-in's register.
			Brivelin.PrilaZo.IO.IORegister theDATRegister = Brivelin.PrilaZo.IO.IOManager.IORegistry[Brivelin.PrilaZo.IO.CyFileType.DAT];

			// set initial directory to be the user open path
			theDATRegister.DefaultPaths.GetDefaultPath();
			d.InitialFolder = new Brivelin.PrilaZo.IO.FileSystemFolder(theDATRegister.DefaultPaths.GetDefaultPath());

			if(d.ShowDialog () != System.Windows.Forms.DialogResult.OK)
				return;

			// Files whose extension is not ".xml" in any letter case are ignored without notice.
			if(System.IO.Path.GetExtension(d.ChosenFile).ToLower() != ".xml")
				return;

			// A chosen loader of another type yields null here, and then nothing is loaded.
			ArConXmlLoader xl = d.ChosenLoader as ArConXmlLoader;
			if (xl != null)
				xl.Load(d.ChosenFile, Brivelin.CyCore.Application.ActiveDocument);
		}

		private void mnuShowHelp_Click(Brivelin.CyCore.IView view)
		{
			System.Windows.Forms.Help.ShowHelp (Brivelin.CyCore.Application.MDIForm, helpFileName, System.Windows.Forms.HelpNavigator.TableOfContents);
		}
		/// <summary>
		/// These are resolved once per instance when it is constructed.
		/// </summary>
		readonly string pPlugInDescription = ResourceHelper.GetString("strPlugInDescription");
		readonly string pAuthor = ResourceHelper.GetString("strPluginAuthor");
		readonly string pPlugInName = ResourceHelper.GetString("strPlugInName");
		readonly string pPlugInVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

		private int ioRegistryIndex = 0;
		private string helpFileName = null; // full path name of help file
	}
}
