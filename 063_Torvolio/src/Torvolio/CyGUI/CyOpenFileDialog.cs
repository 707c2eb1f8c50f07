using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Windows.Forms;
using ColumnHeader=System.Windows.Forms.ColumnHeader;
using ListView=System.Windows.Forms.ListView;
using View=System.Windows.Forms.View;

namespace Torvolio.CyGUI
{
	/// <summary>
	/// FileDialog controller supporting Hard- and SoftLinks
	/// </summary>
	public class CyOpenFileDialog : CyFileDialog, ICyDialogOptionsProvider
	{
		#region Private Members

		private readonly System.ComponentModel.IContainer components;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of CyOpenFileDialog
		/// </summary>
		public CyOpenFileDialog()
			: this(CyFileType.Common, -1, null, null, (FileTypeDescriptionList) null)
		{
		}

        /// <summary>
        /// Initializes a new instance of CyOpenFileDialog
        /// </summary>
        public CyOpenFileDialog(FileTypeDescriptionList fileTypeDescriptionList)
			: this(CyFileType.Common, -1, null, null, fileTypeDescriptionList)
		{
		}

		/// <summary>
		/// Initializes a new instance of CyOpenFileDialog
		/// </summary>
		/// <param name="fileType">The file type.</param>
		public CyOpenFileDialog(CyFileType fileType)
			: this(fileType, -1, null, IOManager.IORegistry[fileType].Loaders, (FileTypeDescriptionList)null)
		{
		}

		/// <summary>
		/// Initializes a new instance of CyOpenFileDialog
		/// </summary>
		/// <param name="fileType">The FileType to show "system memory"(RecentFiles..) based on</param>
		/// <param name="loader">The Loader to show supported file formats based on</param>
		public CyOpenFileDialog(CyFileType fileType, ILoader loader)
			: this(fileType, -1, loader, null, (FileTypeDescriptionList)null)
		{
		}

		/// <summary>
		/// Initializes a new instance of CyOpenFileDialog
		/// </summary>
		/// <param name="fileType">The FileType to show "system memory"(RecentFiles..) based on</param>
		/// <param name="loaderList">The LoaderList to show supported file formats based on</param>
		public CyOpenFileDialog(CyFileType fileType, LoaderList loaderList)
			: this(fileType, -1, null, loaderList, (FileTypeDescriptionList)null)
		{
		}

		/// <summary>
		/// Initializes a new instance of CyOpenFileDialog
		/// </summary>
		/// <param name="fileTypeID">fileTypeID</param>
		/// <param name="loaderList">The LoaderList to show supported file formats based on</param>
		public CyOpenFileDialog(int fileTypeID, LoaderList loaderList)
			: this(CyFileType.UserDefined, fileTypeID, null, loaderList, (FileTypeDescriptionList)null)
		{
		}

		/// <summary>
		/// Initializes a new instance of CyOpenFileDialog
		/// </summary>
		/// <param name="fileType">The FileType to show "system memory"(RecentFiles..) based on.</param>
		/// <param name="fileTypeID">fileTypeID</param>
		/// <param name="loader">The Loader to show supported file formats based on.</param>
		/// <param name="loaderList">The LoaderList to show supported file formats based on.</param>
		/// <param name="fileTypeDescriptionList">The FileTypeDescriptionList to show supported file formats based on (this list will not be used for loading).</param>
		[SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "Torvolio.CyUtil.IO.CyFileType.IGES")]
		private CyOpenFileDialog(CyFileType fileType, int fileTypeID, ILoader loader, LoaderList loaderList, FileTypeDescriptionList fileTypeDescriptionList) : 
			base(fileType, fileTypeID, DialogCreateFlags.HelpButton | DialogCreateFlags.SizableArrow | DialogCreateFlags.OptionsButton)
		{
			InitializeComponent();

			Icon = VersionResources.AppIcon;
			FileListView.AutoUpdate = false;

			string titleformat = ResourceHelper.GetString("strOpenTitle");

			// A user-defined type with a non-negative id takes its title from the id registry
			// entry; otherwise the enum entry is used.
			if (fileType == CyFileType.UserDefined && fileTypeID >= 0)
				Text = String.Format(titleformat, IOManager.IORegistry[fileTypeID].LocalizedFileTypeName);
			else
				Text = String.Format(titleformat,IOManager.IORegistry[fileType].LocalizedFileTypeName);

			FilterComboBox.Items.Clear();
			if (loaderList != null)
			{
				// With a loader list, the first entry is the combined filter across all loaders,
				// followed by one entry per loader and file type.
				FilterComboBox.Items.Add(new FileFilterComboItem(loaderList));
				foreach (ILoader l in loaderList)
                    foreach (IFileTypeDescription ft in l.SupportedFileTypes)
                        FilterComboBox.Items.Add(new FileFilterComboItem(ft,l));
			}
			else if (loader != null)
			{
                foreach (IFileTypeDescription ft in loader.SupportedFileTypes)
                    FilterComboBox.Items.Add(new FileFilterComboItem(ft,loader));
			}
			else if (fileTypeDescriptionList != null)
			{
                // These entries carry a null loader, since loader is null in this branch.
                foreach (IFileTypeDescription ft in fileTypeDescriptionList)
                    FilterComboBox.Items.Add(new FileFilterComboItem(ft, loader));
			}
			// An extra default entry is always appended, so the combo is never empty and index 0
			// is valid.
			FilterComboBox.Items.Add(new FileFilterComboItem());
			FilterComboBox.SelectedIndex = 0;

			// Stays null unless the id overload is used, which selects the enum registry below.
			IORegister ioreg = null;

            if (fileType == CyFileType.UserDefined && fileTypeID >= 0)
				ioreg = IOManager.IORegistry[fileTypeID];

			//If Filetype is UserDefined some fileTypeId overload must be used.


			string path;
			if (ioreg != null)
				path = ioreg.DefaultPaths.LastUsedPath;
			else
                path = IOManager.IORegistry[fileType].DefaultPaths.LastUsedPath;

			// Falls back to the registry default path when the last used folder is unset or no
			// longer exists.
			if (String.IsNullOrEmpty(path) || !System.IO.Directory.Exists(path))
			{
				if (ioreg != null)
					path = ioreg.DefaultPaths.GetDefaultPath();
				else
                    path = IOManager.IORegistry[fileType].DefaultPaths.GetDefaultPath();
			}

			initialFolder = new FileSystemFolder(path);

			// Error updates are suspended during setup and resumed only after filters and the
			// initial folder are set.
			FileListView.AutoUpdate = true;

			PreviewEnabled = true;
		}

		#endregion

		#region Events And Delegates

		#region Event Handlers

		#endregion

		#endregion

		#region Disposes resources

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) components.Dispose();
			base.Dispose(disposing);
		}

		#endregion

		#region Interface Implementations

		#endregion

		#region Public Members

		/// <summary>
		/// Gets the ChosenLoader.
		/// </summary>
		/// <value>The ChosenLoader.</value>
		public ILoader ChosenLoader
		{
			get
			{
				return du;
			}
		}

		/// <summary>
		/// Gets the Options.
		/// </summary>
		/// <value>The options.</value>
		public PropertyContainer Options
		{
			get
			{
				// Only loaders implementing ILoaderOptionsProvider expose options; others, or no
				// chosen loader, give null.
				ILoaderOptionsProvider loaderOptionsProvider = du as Torvolio.PrilaZo.IO.ILoaderOptionsProvider;
				if (loaderOptionsProvider != null)
					return loaderOptionsProvider.LoaderOptions;
				return null;
			}
		}


		/// <summary>
		/// Updates the grid.
		/// </summary>
		public void UpdateGrid()
		{
			// No-op until the options window exists.
			if (optionsWindow != null)
			{
				optionsWindow.PropertyGrid.SelectedObject = Options;
				optionsWindow.PropertyGrid.Refresh();
			}
		}

		#endregion

		#region Internal Members

		#endregion

		#region Protected Members

		#endregion

		#region Private Members

		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(CyOpenFileDialog));
			this.SuspendLayout();
			// 
			// CyOpenFileDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Name = "CyOpenFileDialog";
			this.ResumeLayout(false);
		}

		#endregion
	}
}
