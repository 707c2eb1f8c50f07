/*
 * Plug-in entry point that, after verifying the host application's id, registers the ACP document
 * loader and a scene-node loader with the IO registry. It adds a Help menu entry when the host
 * finds a help file. It also reports name, author and version, and answers license queries,
 * passing trial and license-file handling to LicenseHelper under a fixed handle.
 */
using System;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.Serialization;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Licensing;
using Brivelin.CyPlugIn;

using Application = Brivelin.CyCore.Application;

namespace Brivelin.PlugIns.AcpLoader
{
	public class AcpLoader : IPlugIn, ILicenseComponent
	{
		private readonly string m_name = ResourceHelper.GetString("strPlugInName");
		private readonly string m_description = ResourceHelper.GetString("strPlugInDescription");
		private readonly string m_author = ResourceHelper.GetString("strPlugInAuthor");
		/// <summary>
		/// Taken from the executing assembly, so it follows the build rather than the resources.
		/// </summary>
		private readonly string m_version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

		private string m_helpFilePath;

		/// <summary>
		/// A host whose AppGuid differs from the expected id ends initialization with
		/// InvalidHostAppException before anything is registered.
		/// </summary>
		public void Initialize(IPlugInHost plugInHost)
		{
			// check if the host application is a valid host
			if (!Application.AppGuid.Equals(new Guid(@"{4A5A6443-4888-43d7-8048-A78984EE9D7D}")))
			{
				throw new InvalidHostAppException();
			}

			// register the document-loader
			IOManager.IORegistry[CyFileType.CYX].Loaders.Add(new AcpDocumentLoader());
			// register the node-loader
			IOManager.IORegistry[CyFileType.CYN].Loaders.Add(new AcoSceneNodeLoader());

			// build the path to the help file
			this.m_helpFilePath = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));

			// add a menu entry if the help file exists
			if (this.m_helpFilePath != null)
			{
				PlugInMenuEntry menuEntry = new PlugInMenuEntry(this, ResourceHelper.GetString("strPlugInName"), MenuCategories.Help, SubMenuCategories.Help_Other, this.OnMenuClicked, -1, null);
				plugInHost.MenuAddEntry(menuEntry);
			}
		}

		public void Dispose()
		{
		}

		public string Description
		{
			get { return this.m_description; }
		}

		public string Author
		{
			get { return this.m_author; }
		}

		public string Name
		{
			get { return this.m_name; }
		}

		public string Version
		{
			get { return this.m_version; }
		}

		private void OnMenuClicked(IView view, string menuCommand)
		{
			Help.ShowHelp(Application.MDIForm, this.m_helpFilePath, HelpNavigator.TableOfContents);
		}

		private static readonly Guid s_licenseHandle = new Guid(@"{0B37D298-E9D6-487F-AA1D-EE952C5656F2}");

		#region ILicenseComponent Members

		public string ApplicationID
		{
			get { return "AcpLoader"; }
		}

		public bool IsLicensed
		{
			// Always reports licensed; the trial values below are still read from LicenseHelper.
			get { return true; }
		}

		public int TrialDaysLeft
		{
			get { return LicenseHelper.TrialDaysLeft(s_licenseHandle); }
		}

		public bool TrialExpired
		{
			get { return LicenseHelper.HasExpired(s_licenseHandle); }
		}

		/// <summary>
		/// Returns 1 when LicenseHelper accepts the file under the "AcpLoader" id, 0 otherwise.
		/// </summary>
		public int ReadLicenseFile(string path)
		{
			if (LicenseHelper.AddLicense(path, "AcpLoader")) { return 1; }
			else return 0;
		}

		#endregion
	}
}
