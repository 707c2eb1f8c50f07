using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Windows.Forms;
using ColumnHeader=System.Windows.Forms.ColumnHeader;
using Label=System.Windows.Forms.Label;
using ListView=System.Windows.Forms.ListView;
using View=System.Windows.Forms.View;
namespace Torvolio.CyGUI
{
	/// <summary>
	/// FileDialog controller supporting Hard- and SoftLinks
	/// </summary>
	public class CySaveFileDialog : CyFileDialog, ICyDialogOptionsProvider
	{
		#region Private Members

		#endregion

		#region Constructors

		private readonly System.ComponentModel.IContainer components;
		
		/// <summary>
		/// Initializes a new instance of CySaveFileDialog
		/// </summary>
		public CySaveFileDialog()
            : this(CyFileType.Common, -1, null, null, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of CySaveFileDialog
		/// </summary>
		/// <param name="fileType">The file type.</param>
		public CySaveFileDialog(CyFileType fileType)
			: this(fileType, -1, null, IOManager.IORegistry[fileType].Writers, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of CySaveFileDialog
		/// </summary>
		/// <param name="fileType">The file type.</param>
		/// <param name="writer">The writer.</param>
		public CySaveFileDialog(CyFileType fileType, IWriter writer)
			: this(fileType, -1, writer, null, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of CySaveFileDialog
		/// </summary>
		/// <param name="fileType">The file type.</param>
		/// <param name="writerList">The writer list.</param>
        public CySaveFileDialog(CyFileType fileType, WriterList writerList)
            : this(fileType, -1, null, writerList, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of CySaveFileDialog that opens at a file: an existing file
		/// is shown in its folder and selected; a file not written yet leaves the dialog in the
		/// type's last used folder.
		/// </summary>
		/// <param name="fileType">The file type.</param>
		/// <param name="writerList">The writer list.</param>
		/// <param name="fileName">The full path of the file.</param>
		public CySaveFileDialog(CyFileType fileType, WriterList writerList, string fileName)
			: this(fileType, -1, null, writerList, null)
		{
			InitialFile = fileName;
		}

		/// <summary>
		/// Initializes a new instance of CySaveFileDialog
		/// </summary>
		/// <param name="fileTypeID">fileTypeID</param>
		/// <param name="writerList">The writer list.</param>
		public CySaveFileDialog(int fileTypeID, WriterList writerList)
			: this(CyFileType.UserDefined, fileTypeID, null, writerList, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of CySaveFileDialog
		/// </summary>
        /// <param name="fileType">The file type.</param>
		/// <param name="writer">The writer.</param>
		/// <param name="fileDesc">The file desc for definint a file extension not registered with trec.</param>
		public CySaveFileDialog(CyFileType fileType, IWriter writer, IFileTypeDescription fileDesc)
            : this(fileType, -1, writer, null, fileDesc)
        {
        }

        private CySaveFileDialog(CyFileType fileType, int fileTypeID, IWriter writer, WriterList writerList, IFileTypeDescription fileDesc)
            : base(fileType, fileTypeID, DialogCreateFlags.HelpButton | DialogCreateFlags.SizableArrow | DialogCreateFlags.OptionsButton)
        {
            InitializeComponent();

            Icon = VersionResources.AppIcon;
            FileListView.AutoUpdate = false;

        	string titleformat = ResourceHelper.GetString("strSaveTitle");

			// Same title rule as the registry choice below: the id entry is used only for
			// user-defined types with id >= 0.
			if (fileType == CyFileType.UserDefined && fileTypeID >= 0)
				Text = String.Format(titleformat, IOManager.IORegistry[fileTypeID].LocalizedFileTypeName);
			else
				Text = String.Format(titleformat, IOManager.IORegistry[fileType].LocalizedFileTypeName);

			IORegister foo;
			if (fileType == CyFileType.UserDefined && fileTypeID >= 0)
				foo = IOManager.IORegistry[fileTypeID];
			else
				foo = IOManager.IORegistry[fileType]; 

            FilterComboBox.Items.Clear();
            
            // An explicit description plus writer yields exactly one filter and overrides the
            // lists.
            if (fileDesc != null && writer != null)
            {
                FilterComboBox.Items.Add(new FileFilterComboItem(fileDesc,writer));
            }
            else if (writerList != null && writerList.Count > 0)
            {
                foreach (IWriter w in writerList)
                    foreach (IFileTypeDescription ft in w.SupportedFileTypes)
                        FilterComboBox.Items.Add(new FileFilterComboItem(ft,w));
            }
            else if (writer != null)
            {
                foreach (IFileTypeDescription ft in writer.SupportedFileTypes)
                    FilterComboBox.Items.Add(new FileFilterComboItem(ft,writer));
            }
            else
            {
                // Entries from the registry carry a null writer, since writer is null here.
                foreach (IFileTypeDescription ws in foo.WritableFileTypes)
                    FilterComboBox.Items.Add(new FileFilterComboItem(ws,writer));
            }
            // The default entry is added only when nothing else was listed, unlike the open dialog
            // which always appends it.
            if (FilterComboBox.Items.Count == 0)
                FilterComboBox.Items.Add(new FileFilterComboItem());
            FilterComboBox.SelectedIndex = 0;
            
            string path = foo.DefaultPaths.LastUsedPath;
			// The fallback is the user path, not the default path the open dialog uses.
			if (String.IsNullOrEmpty(path) || !System.IO.Directory.Exists(path))
				path = foo.DefaultPaths.GetUserPath();

			//Om det är en read-only skiva blir det ett exception för Directory.GetAccessControl, 
			//plus att det blir ett stort antal exceptions för vissa andra områden...
			try
			{
				var fp = new System.Security.PermissionSet(System.Security.Permissions.PermissionState.None);
				var fb = new System.Security.Permissions.FileIOPermission(System.Security.Permissions.FileIOPermissionAccess.Write, path);
				fp.AddPermission(fb);
				if (!fp.IsSubsetOf(AppDomain.CurrentDomain.PermissionSet))
					path = foo.DefaultPaths.UserPath;
			}
			catch //SecurityException
			{
				path = foo.DefaultPaths.UserPath;
			}
			initialFolder = new FileSystemFolder(path);
            
            FileListView.AutoUpdate = true;
            // The save dialog hides the box the open dialog shows.
            PreviewEnabled = false;
		}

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
		/// Gets the ChosenWriter.
		/// </summary>
		/// <value>The ChosenWriter.</value>
		public IWriter ChosenWriter
		{
			get
			{
				return dw;
			}
		}

		/// <summary>
		///    Set the file filter index.
		///    <remarks>
		///         For some reasons, the file filter index needs to be inremented by one in some cases.
		///         This behaviour can now be controlled manually with the help of this property. It is related to setting the default file name:
		///         
		///          If your program works in single file mode, you will experience the problem that a single compound file is always saved using the first file type registered in your file dialog. 
		///          This is because the FileTypeIndex property value of the Windows Open Dialog class is always 1 after a user cancel (hit the escape key while the dialog is visible). 
		///         
		///         This feature works well ex Cities with ex Models, but not with ex Talyps with tod's. It seems that ansiteckning needs to be seto to 3.
		///        </remarks>
		///    </summary>
		public int SelectedFileTypeIndex
		{
			set
			{
				// Out-of-range indices are ignored; negative values reach SelectedIndex unchecked.
				if (FilterComboBox.Items.Count <= value)
				{
					return;
				}
				FilterComboBox.SelectedIndex = value;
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
				// Null until a writer has been chosen.
				if (dw != null)
					return dw.WriterOptions;
				return null;
			}
		}

		/// <summary>
		/// Updates the grid.
		/// </summary>
		public void UpdateGrid()
		{
			if (optionsWindow != null)
			{
				// Rebinds the grid to the current options, which change with the chosen writer.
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
			ComponentResourceManager resources = new ComponentResourceManager(typeof(CySaveFileDialog));
			this.SuspendLayout();
			// 
			// CySaveFileDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Name = "CySaveFileDialog";
			this.ResumeLayout(false);
		}

		#endregion
	}
}
