/*
 * Implements a Windows Forms file picker that the open and save dialogs share. It combines a shell
 * folder list with sortable columns, a side bar of places and favorites, a preview pane, a
 * file-name box and a filter box. The constructor builds the controls and one sort state per
 * column. ShowDialog(owner) picks the start folder, applies the initial sort, runs the modal loop,
 * then finishes chosenFile (loader lookup, default extension) and records the last used folder.
 * OnFinishingDialog checks the typed name when OK is pressed, and branches throughout test `this
 * is CyOpenFileDialog` or `this is CySaveFileDialog` at run time.
 */
namespace Torvolio.CyGUI
{
	using System;
	using System.IO;
	using System.ComponentModel;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Diagnostics;
	using Torvolio.PrilaZo;
	using Torvolio.PrilaZo.IO;
	using Torvolio.PrilaZo.Win32;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls;
	using Torvolio.WelneRel.Controls;
	using Infragistics.Win;

	/// <summary>
	/// EN: This class represents a file dialog as frontend
	/// for a list where users can do a selection. It has building elements
	/// like file preview and sort by columns and is extended by its sister dialog
	/// classes. <br></br>
	/// Archtectural issues:
	/// <list type="number">
	/// <item><description>EN: You can create it in the form of an <see cref="CyOpenFileDialog"/>
	/// or <see cref="CySaveFileDialog"/>.</description></item>
	/// </list>
	/// </summary>
	/// <seealso cref="CyOpenFileDialog"/>
	/// <seealso cref="CySaveFileDialog"/>
	public class CyFileDialog : CyDialog
	{
		/// <summary>
		/// One double quote; OnFinishingDialog strips at most one from each end of the typed name,
		/// so "\"report.txt\"" becomes report.txt.
		/// </summary>
		new private const string Quote = "\"";
		/// <summary>
		/// Full path of the picked file, shared by selection, double-click, InitialFile and
		/// OnFinishingDialog, and read after the dialog closes through ChosenFile and by
		/// ShowPdf_Click.
		/// </summary>
		private string chosenFile;
		private AutoCompleteComboBox fileComboBox;
		private CatalogListView fileListView;
		/// <summary>
		/// Indexed by column number and sized to the column count in the constructor; after a
		/// column click at most one entry is not None.
		/// </summary>
		private List<SortOrder> sortOrders;
		private System.Windows.Forms.ImageList imageList;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Positions in fileListView.SmallImageList, filled by UpdateTexts; ShowDialog calls
		/// UpdateTexts before the first column click reads them.
		/// </summary>
		private int arrowUpImageIndex;
		private int arrowDownImageIndex;
		private FavListBox favListBox;
		private CyListBarItem itemDesktop;
		private CyListBarItem itemMyComputer;
		private CyListBarItem itemCatalog;
		private CyListBarItem itemCatalogFiles;
		private CyListBarItem itemMyFiles;
		private CyListBarItem itemFavs;
		private CyListBarItem itemNetwork;
		private CyListBar listBar;
		private Label pathLabel;
		private PathLabel pathValueLabel;
		private ColumnHeader titleColumn;
		private ComboBox filterComboBox;
		private GroupBox previewGroupBox;
		private CheckBox previewCheckBox;
		private PreviewPictureBox previewPictureBox;
		private Label detailsLabel;
		private Label detailsValueLabel;
		private Label nameValueLabel;
		private Label nameLabel;
		private Button dirUpButton;
		private Button smallButton;
		private Button dirNewButton;
		private Button favButton;
		private Button showPdfButton;
		private ColumnHeader dateColumn;
		private ColumnHeader sizeColumn;

		/// <summary>
		/// EN: Creates an instance of a <c>CyFileDialog</c>.
		/// </summary>
		/// <seealso cref="Torvolio.CyUtil.IO.CyFileType"/>
		public CyFileDialog()
			: this(CyFileType.All, -1)
		{	}
		
		/// <summary>
		/// EN: Creates an instance of a <c>CyFileDialog</c>.
		/// </summary>
		/// <seealso cref="Torvolio.CyUtil.IO.CyFileType"/>
		/// <param name="fileType">The type of the file. This could be a
		/// known type from the enumeration or simply <paramref name="CyFileType.Unknown"/>.</param>
		/// <param name="fileTypeID">The ID managed by class <c>IORegistry</c>.
		/// It is used to examine the correct filter for the file listing.</param>
		public CyFileDialog(CyFileType fileType, int fileTypeID)
			: this(fileType, fileTypeID, DialogCreateFlags.HelpButton | DialogCreateFlags.SizableArrow)
		{	}
		
		/// <summary>
		/// -1 means no ID; GetIORegister looks up by ID only when the type is Unknown and the ID is
		/// zero or more.
		/// </summary>
		protected int initialFileTypeID = -1;
		/// <summary>
		/// Null until InitialFolder or InitialFile is set; ShowDialog then falls back to the
		/// desktop.
		/// </summary>
		protected FileSystemFolder initialFolder;
		protected CyFileType initialFileType;
		/// <summary>
		/// When set, its default and user paths take precedence over the registry entry for the
		/// Catalog-files and My-files side-bar items.
		/// </summary>
		protected IFileTypeCategory fileTypeCategory = null;
		internal ILoader du = null;
		internal IWriter dw = null;
		
		/// <summary>
		/// EN: Creates an instance of a <c>CyFileDialog</c>.
		/// </summary>
		/// <seealso cref="Torvolio.CyUtil.IO.CyFileType"/>
		/// <param name="fileType">The type of the file. This could be a
		/// known type from the enumeration or simply <paramref name="CyFileType.Unknown"/>.</param>
		/// <param name="fileTypeID">The ID managed by class <c>IORegistry</c>.
		/// It is used to examine the correct filter for the file listing.</param>
		/// <param name="dialogCreateFlags">The flags for the style of the dialog.</param>
		public CyFileDialog(CyFileType fileType, int fileTypeID, DialogCreateFlags dialogCreateFlags)
			: base(dialogCreateFlags)
		{
			// Must run first: every line below uses controls that InitializeComponent creates.
			InitializeComponent();
			
			this.imageList = new ImageList();
			imageList.ImageSize = new Size(16, 16);
			sortOrders = new List<SortOrder>();
			// A placeholder sorter; each column click replaces it with a new ColumnSorter carrying
			// the column and order.
			fileListView.ListViewItemSorter = new ColumnSorter();
			// There is one sort order per list column, all starting at none. FileListView is fileListView,
			// so the columns are the ones InitializeComponent added above.
			for (int c = 0; c < this.FileListView.Columns.Count; c++)
			{
				sortOrders.Add(SortOrder.None);
			}
			
			// Kept for GetIORegister, which resolves the registry entry again on every call.
			initialFileType   = fileType;
			initialFileTypeID = fileTypeID;
			
			//
			// Toolips for buttons
			ToolTips.SetToolTip(dirUpButton, ResourceHelper.GetString("tipDirUp"));
			ToolTips.SetToolTip(smallButton, ResourceHelper.GetString("tipSmall"));
			ToolTips.SetToolTip(dirNewButton, ResourceHelper.GetString("tipDirNew"));
			ToolTips.SetToolTip(showPdfButton, ResourceHelper.GetString("tipShowPdf"));
			ToolTips.SetToolTip(favButton, ResourceHelper.GetString("tipFav"));
			
			//
			// Working parameters
			showPdfButton.Enabled = false;
			
			//
			// Favorites
			this.favListBox.Visible = false;
			
			//
			// ListView for files
			fileListView.AutoUpdate = false;
			fileListView.SetRootFolder(Shell32Api.ShellSpecialFolderType.Desktop);
			fileListView.AutoUpdate = true;
			
			//
			// Init
			this.favListBox.Initialize(fileType, fileTypeID);
		}
		
		#region Dispose
		/// <summary>
		/// EN: Dispose all managed and unmanaged resources.
		/// </summary>
		/// <param name="disposing">true to release both managed and unmanaged
		/// resources; false to release only unmanaged resources.</param>
		protected override void Dispose(bool disposing)
		{
			// Only the designer container is released here, and only when disposing is true; the
			// base class handles the rest.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			
			base.Dispose(disposing);
		}
		#endregion

		#region CyDialog Members
		/// <summary>
		/// A result other than OK passes with no checks. For OK the checks run in this order: name
		/// present, save target folder present and writable, quotes stripped, invalid characters,
		/// path resolved, save extension, open file exists, save overwrite confirmed. Each failing
		/// check sets e.Cancel so the dialog stays open. The writability check shows no message of
		/// its own and leaves any message to IOManager, which gets this form as owner.
		/// </summary>
		protected override void OnFinishingDialog(Object sender, CyFinishDialogEventArgs e)
		{
			base.OnFinishingDialog(sender, e);
			if (e.Result != DialogResult.OK)
			{
				return;
			}
			
			if (fileComboBox.Text.Length == 0)
			{
				MessageBox.Show(this, ResourceHelper.GetString("msgNeedFilename"), this.Text,
					MessageBoxButtons.OK, MessageBoxIcon.Hand);
				e.Cancel = true;
				return;
			}
			
			if (this is CySaveFileDialog)
			{
				if (fileListView.CurrentPath.Length == 0)
				{
					MessageBox.Show(this, ResourceHelper.GetString("msgNoTargetFolder"), this.Text,
						MessageBoxButtons.OK, MessageBoxIcon.Hand);
					e.Cancel = true;
					return;
				}
				
				if (!IOManager.IsDirWriteable(fileListView.CurrentPath, true, this))
				{
					e.Cancel = true;
					return;
				}
			}
			
			string fqn = fileComboBox.Text;
			if (fqn.StartsWith(Quote))
			{
				fqn = fqn.Remove(0, Quote.Length);
			}
			if (fqn.EndsWith(Quote))
			{
				fqn = fqn.Remove(fqn.Length - Quote.Length, Quote.Length);
			}
			// GetInvalidFileNameChars includes the directory separator, so a full path typed into the
			// box would normally be rejected. CheckInvalidFilePathCharacters lets it through only when
			// the text starts with the separator.
			if (CheckInvalidFilePathCharacters(fqn) != String.Empty)
			{
				MessageBox.Show(ResourceHelper.GetString("msgInvalidFilename"));
				e.Cancel = true;
				return;
			}
			
			// Text naming an existing file by a full path is used as is. Any other text is taken
			// relative to the folder being shown.
			if (Path.IsPathRooted(fqn) && File.Exists(fqn))
			{
				chosenFile = fqn;
			}
			else
			{
				chosenFile = Path.Combine(fileListView.CurrentPath, fqn);
			}
			
			// The default extension is appended to the whole name, so an extension the filter does
			// not include stays in front of it rather than being replaced.
			if (this is CySaveFileDialog)
			{
				string ext = Path.GetExtension(chosenFile);
				IFileTypeDescription ft = fileListView.Filter;
				if (String.IsNullOrEmpty(ext) || (ft != null && !ft.IncludesExtension(ext)))
				{
					chosenFile = AddDefaultExtension(chosenFile);
				}
			}
			
			if (this is CyOpenFileDialog && !File.Exists(chosenFile))
			{
				MessageBox.Show(this, ResourceHelper.GetString("msgFileDoesntExist"), this.Text,
					MessageBoxButtons.OK, MessageBoxIcon.Hand);
				e.Cancel = true;
				return;
			}
			
			// Button2 (Cancel) is the default, so pressing Enter on the prompt keeps the dialog
			// open and the file untouched.
			if (this is CySaveFileDialog && File.Exists(chosenFile))
			{
				string s = ResourceHelper.GetString("msgConfirmFileOverwrite")
					+ Environment.NewLine + Environment.NewLine + chosenFile;
				if (MessageBox.Show(this, s, this.Text, MessageBoxButtons.OKCancel,
					MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) != DialogResult.OK)
				{
					e.Cancel = true;
					return;
				}
			}
		}
		#endregion

		#region CheckInvalidFilePathCharacters
		/// <summary>
		/// EN: Checks a passed string whether it includes invalid
		/// characters.
		/// </summary>
		/// <param name="str">String to examine</param>
		/// <returns>The first invalid character as a string or an empty string if the
		/// string is valid.</returns>
		private string CheckInvalidFilePathCharacters(string str)
		{
			// Returns the first invalid character in the order of GetInvalidFileNameChars, not the
			// first one that appears in str. The directory separator is skipped only when str starts
			// with one (a rooted path). For example, "\\a\\b" passes, while "a\\b" returns "\\".
			char[] inv = Path.GetInvalidFileNameChars();
			for (int c = 0; c < inv.Length; c++)
			{
				if (str.Contains(inv[c].ToString()))
				{
					if (str.StartsWith(inv[c].ToString()) && inv[c] == Path.DirectorySeparatorChar)
					{
						continue;
					}
					return inv[c].ToString();
				}
			}
			return String.Empty;
		}
		#endregion

		#region Properties
		/// <summary>
		/// EN: Set the initial folder for the dialog. If no special folder
		/// is set, the desktop will be shown.
		/// </summary>
		[Browsable(false)]
		public FileSystemFolder InitialFolder
		{
			// Null is ignored. The first set stores the caller's object itself; later sets copy
			// into it through CopyValuesFrom, so the last value wins.
			set
			{
				if (value == null)
				{
					return;
				}
				if (initialFolder == null)
				{
					initialFolder = value;
				}
				else
				{
					initialFolder.CopyValuesFrom(value);
				}
			}
		}

		/// <summary>
		/// EN: Coordinates to a file, whose folder will be initially
		/// shown in the dialog.
		/// This is useful for the display of filter combinations alternatively
		/// to the <c>InitialFolder</c>.
		/// </summary>
		[Browsable(false)]
		public string InitialFile
		{
			// Has an effect only for an existing file. It sets both the start folder and
			// chosenFile, which ShowDialog then tries to select in the list.
			set
			{
				if (File.Exists(value))
				{
					if (initialFolder == null)
					{
						initialFolder = new FileSystemFolder(Path.GetDirectoryName(value));
					}
					else
					{
						initialFolder.Path = Path.GetDirectoryName(value);
					}
					chosenFile = value;
				}
			}
		}
		
		/// <summary>
		/// EN: The path to the selected file object.
		/// </summary>
		[Browsable(false)]
		public string ChosenFile
		{
			get
			{
				return chosenFile;
			}
		}
		
		/// <summary>
		/// EN: The type of the chosen file.
		/// </summary>
		[Browsable(false)]
		public IFileTypeDescription ChosenFilter
		{
			// Reflects the filter DropDownChanged last applied to the list.
			get
			{
				return fileListView.Filter;
			}
		}

		/// <summary>
		/// EN: The category of file types which provides the default paths.
		/// </summary>
		[Browsable(false)]
		public IFileTypeCategory FileTypeCategory
		{
			get
			{
				return this.fileTypeCategory;
			}
			set
			{
				this.fileTypeCategory = value;
			}
		}
		
		#endregion

		#region Internal properties
		internal CatalogListView FileListView
		{
			get
			{
				return this.fileListView;
			}
		}
		
		internal ComboBox FilterComboBox
		{
			get
			{
				return this.filterComboBox;
			}
		}
		
		/// <summary>
		/// Enabled and Checked move together, and Reset treats the preview as on only when both are
		/// true; changing Checked raises CheckedChanged, which calls Reset.
		/// </summary>
		internal bool PreviewEnabled
		{
			set
			{
				previewCheckBox.Enabled = value;
				previewCheckBox.Checked = value;
			}
		}
		#endregion
		
		/// <summary>
		/// EN: Do not call this method creating a FileDialog.
		/// Use <c>IOManager.FolderDialog</c>, <c>IOManager.OpenFileDialog</c>
		/// or <c>IOManager.SaveFileDialog</c> instead.
		/// </summary>
		public new DialogResult ShowDialog()
		{
			// The null is cast so the owner overload is chosen; the ICyDialogObject overload
			// always throws.
			return ShowDialog((IWin32Window)null);
		}

		/// <summary>
		/// EN: Do not call this method creating a FileDialog.
		/// Use <c>IOManager.FolderDialog</c>, <c>IOManager.OpenFileDialog</c>
		/// or <c>IOManager.SaveFileDialog</c> instead.
		/// </summary>
		public new DialogResult ShowDialog(ICyDialogObject dialogObject)
		{
			throw new BaseException("Not the way a file dialog should be used!");
		}
		
		/// <summary>
		/// EN: Do not call this method creating a FileDialog.
		/// Use <c>IOManager.FolderDialog</c>, <c>IOManager.OpenFileDialog</c>
		/// or <c>IOManager.SaveFileDialog</c> instead.
		/// </summary>
		public new DialogResult ShowDialog(IWin32Window owner)
		{
			// The start folder is resolved here rather than in the constructor, so InitialFolder
			// and InitialFile can still be set after construction.
			if (initialFolder == null)
			{
				initialFolder = new FileSystemFolder(Shell32Api.ShellSpecialFolderType.Desktop);
			}
			if (initialFolder.IsVirtual)
			{
				fileListView.SetCurrentFolder(initialFolder.SpecialFolderType);
			}
			else
			{
				fileListView.CurrentPath = initialFolder.Path;
			}
			// UpdateTexts fills the arrow indices first. The simulated click on column 0 then
			// turns its None order into Ascending, so the list opens sorted ascending by the first
			// column.
			this.UpdateTexts();
			CataloglistView_ColumnClick(this, new ColumnClickEventArgs(0));
			
			//
			// Set the dialog arguments like DialogResult.Cancel
			this.finishDialogArgs = new CyFinishDialogEventArgs(DialogResult.Cancel);
			fileListView.EnableDoubleBuffering();
			// Reset is skipped only when a preset file was found and selected; otherwise it brings
			// the preview pane in line with the checkbox.
			bool reset = true;
			if (!string.IsNullOrEmpty(this.chosenFile)) {
				reset = !fileListView.SelectItem(this.chosenFile);
			}
			if (reset)
			{
				Reset();
			}
			
			//
			// ShowDialog
			DialogResult recallDialogResult = base.ShowDialog(owner, (CyDialogData)null);
			if (recallDialogResult == DialogResult.OK)
			{
				// For open, the loader is looked up from the file's extension only when
				// DropDownChanged left du null.
				if (this is CyOpenFileDialog && du == null)
				{
					du = IOManager.FindLoaderByExtension(chosenFile);
				}
				// Applies to the final chosenFile the same rule OnFinishingDialog uses: a missing
				// extension, or one the current filter does not include, gets the default
				// extension appended.
				if (this is CySaveFileDialog)
				{
					string ext = Path.GetExtension(chosenFile);
					if (String.IsNullOrEmpty(ext))
					{
						chosenFile = AddDefaultExtension(chosenFile);
					}
					else
					{
						IFileTypeDescription ft = fileListView.Filter;
						if (ft != null && !ft.IncludesExtension(ext))
						{
							chosenFile = AddDefaultExtension(chosenFile);
						}
					}
				}
				
				// The last used folder is stored only when the registry entry resolves;
				// GetIORegister returns null on any lookup failure.
				IORegister ioRegister = GetIORegister();
				if (ioRegister != null)
				{
					ioRegister.DefaultPaths.LastUsedPath = Path.GetDirectoryName(chosenFile);
				}
			}
			
			//
			// Remove all recources allocated from file listing ...
			base.Dispose();
			
			return recallDialogResult;
		}
		
		
		#region Event FileDialog_Activate
		/// <summary>
		/// On activation an open dialog focuses the file list and a save dialog focuses the name
		/// box.
		/// </summary>
		private void FileDialog_Activate(object sender, EventArgs e)
		{
			if (this is CyOpenFileDialog)
			{
				fileListView.Focus();
			}
			else if (this is CySaveFileDialog)
			{
				fileComboBox.Focus();
			}
		}
		#endregion

		#region Event FileDialog_Layout
		/// <summary>
		/// Reacts only to layout caused by the form's own Bounds changing. The list and the preview
		/// column split the width w equally. Example: w = 604 gives each half (int)(0.5*600) = 300,
		/// with the preview box starting 4 pixels right of the list. Inside the group box the
		/// labels are stacked upward from detailsValueLabel, and the picture takes the height left
		/// above nameLabel.
		/// </summary>
		private void FileDialog_Layout(object sender, LayoutEventArgs e)
		{
			if (e == null ||
				!(e.AffectedControl is CyFileDialog) ||
				e.AffectedProperty != "Bounds")
			{
				return;
			}
			
			SuspendLayout();
			
			int w = previewCheckBox.Right - fileListView.Left;
			fileListView.Height = listBar.Height;
			fileListView.Width = (int)(0.5*(w-4));
			this.favListBox.Height = fileListView.Height;
			this.favListBox.Width = fileListView.Width;
			
			previewGroupBox.Left   = fileListView.Right + 4;
			previewGroupBox.Height = listBar.Height - filterComboBox.Height - 4 - fileComboBox.Height - 4;
			previewGroupBox.Width  = (int)(0.5*(w-4));

			pathValueLabel.Width = fileListView.Width;

			dirUpButton.Left = pathValueLabel.Left + pathValueLabel.Width + 4;
			smallButton.Left = dirUpButton.Left + dirUpButton.Width + 4;
			dirNewButton.Left = smallButton.Left + smallButton.Width + 4;
			showPdfButton.Left = dirNewButton.Left + dirNewButton.Width + 4;
			favButton.Left = showPdfButton.Left + showPdfButton.Width + 4;
			
			fileComboBox.Left  = previewGroupBox.Left;
			fileComboBox.Top   = previewGroupBox.Bottom + 4;
			fileComboBox.Width = previewGroupBox.Width;
			
			filterComboBox.Left  = previewGroupBox.Left;
			filterComboBox.Top   = fileComboBox.Bottom + 4;
			filterComboBox.Width = previewGroupBox.Width;
			
			detailsValueLabel.Left  = 4;
			detailsValueLabel.Width = previewGroupBox.Width - 16;
			detailsValueLabel.Top   = previewGroupBox.Bottom - 48 - detailsValueLabel.Height;
			
			detailsLabel.Left  = 4;
			detailsLabel.Top   = detailsValueLabel.Top - 4 - detailsLabel.Height + 3;
			
			nameValueLabel.Left  = 4;
			nameValueLabel.Top   = detailsLabel.Top - 4 - nameValueLabel.Height;
			
			nameLabel.Left  = 4;
			nameLabel.Top   = nameValueLabel.Top - 4 - nameLabel.Height + 3;
			
			previewPictureBox.Left    = 4;
			previewPictureBox.Height  = nameLabel.Top - 8 - previewPictureBox.Top;
			previewPictureBox.Width   = detailsValueLabel.Width;

			ResumeLayout();
		}
		#endregion

		#region CurrenPathChanged
		/// <summary>
		/// Folder changes from any source arrive here. A null folder leaves the label as it is.
		/// </summary>
		private void CurrenPathChanged(Object sender, CatalogPathEventArgs e)
		{
			if (e.Folder == null)
			{
				return;
			}
			
			if (e.Folder.IsVirtual)
			{
				// specialFolderNames is indexed by the special-folder type, and its entry is cast
				// to string.
				pathValueLabel.Text = (string)FileSystemFolder.specialFolderNames[e.Folder.SpecialFolderType];
			}
			else
			{
				pathValueLabel.Text = e.Folder.Path;
			}
			ToolTips.SetToolTip(pathValueLabel, pathValueLabel.Text);
			
			// The up button is disabled at the list's root and enabled everywhere else.
			if (fileListView.IsRoot)
			{
				dirUpButton.Enabled = false;
			}
			else
			{
				dirUpButton.Enabled = true;
			}
			
			// Reapplies the sort arrows to the column headers after the list changed folder.
			UpdateTexts();
		}
		#endregion

		#region ListView_SelectedIndexChanged
		/// <summary>
		/// Each selection change first releases the previous preview image. For a selected file it
		/// sets chosenFile, the preview texts, the name box and the PDF button. For a folder it
		/// clears the preview and the name box. With no selection only the name box is cleared, and
		/// chosenFile keeps the last file.
		/// </summary>
		private void ListView_SelectedIndexChanged(Object sender, EventArgs e)
		{
			showPdfButton.Enabled = false;
			// The image is detached from the picture box before disposal, so the box never holds a
			// disposed image.
			Image v = previewPictureBox.PreviewImage;
			previewPictureBox.PreviewImage = null;
			if (v != null)
			{
				v.Dispose();
			}
			
			if (fileListView.SelectedItems.Count > 0)
			{
				CatalogListViewItem item = (CatalogListViewItem)fileListView.SelectedItems[0];
				if (!item.IsDir)
				{
					chosenFile = item.FileName;
					previewPictureBox.PreviewDescription = ResourceHelper.GetString("strLastChanges")
						+ item.ShellFolderItem.ModifyDate.ToShortDateString();
					previewPictureBox.PreviewName = item.PreviewName;
					// A provider's freshly built image is preferred over the item's cached one,
					// but only when the item has a cached image at all.
					if (item.PreviewImage != null)
					{
						if (item.PreviewProvider != null)
						{
							PreviewInfo pi = item.PreviewProvider.CreatePreviewInfo(item.FileName);
							if (pi != null && pi.Image != null)
							{
								previewPictureBox.PreviewImage = new Bitmap(pi.Image); // do not temper the avai composition
							}
							else
							{
								previewPictureBox.PreviewImage = new Bitmap(item.PreviewImage); // do not temper the avai composition
							}
						}
						else
						{
							previewPictureBox.PreviewImage = new Bitmap(item.PreviewImage); // do not temper the avai composition
						}
					}
					else
					{
						previewPictureBox.PreviewImage = null;
					}
					if (File.Exists(Path.ChangeExtension(chosenFile, ".pdf")))
					{
						showPdfButton.Enabled = true;
					}
					fileComboBox.Text = Path.GetFileName(chosenFile);
				}
				else
				{
					previewPictureBox.PreviewDescription = String.Empty;
					previewPictureBox.PreviewName = String.Empty;
					previewPictureBox.PreviewImage = null;
					fileComboBox.Text = String.Empty;
				}
				// Reset copies PreviewName and PreviewDescription into the labels, so it must run
				// after they are set above.
				Reset();
			}
			else
			{
				fileComboBox.Text = String.Empty;
			}
		}
		#endregion

		#region ListView_Updated
		/// <summary>
		/// Rebuilds the name box's completion list from the titles of files only, leaving folders
		/// out, each time the list reports an update.
		/// </summary>
		private void ListView_Updated(Object sender, EventArgs e)
		{
			fileComboBox.HiddenList.Clear();
			foreach (CatalogListViewItem item in fileListView.Items)
			{
				if (!item.IsDir)
				{
					fileComboBox.HiddenList.Add(item.FileTitle);
				}
			}
		}
		#endregion
		
		#region ListView_ItemDoubleClick
		/// <summary>
		/// Double-clicking a file accepts it at once; double-clicking a folder is ignored here.
		/// </summary>
		private void ListView_ItemDoubleClick(Object sender, CatalogItemEventArgs e)
		{
			if (e.Item.IsDir)
			{
				return;
			}
			SetChosenFile(e.Item.FileName);
			this.finishDialogArgs.Cancel = false;
			this.finishDialogArgs.Result = DialogResult.OK;
			this.DialogResult = DialogResult.OK;
			Close();
		}
		#endregion

		#region ListBarDesktop_Click
		/// <summary>
		/// Like the other side-bar handlers, it leaves favorites mode first, then navigates, then
		/// reapplies the sort arrows.
		/// </summary>
		private void ListBarDesktop_Click(Object sender, EventArgs e)
		{
			SetMode(false);
			fileListView.SetCurrentFolder(Shell32Api.ShellSpecialFolderType.Desktop);
			UpdateTexts();
		}
		#endregion

		#region UpdateTexts
		/// <summary>
		/// Appends the two arrow bitmaps to SmallImageList and records their positions as its last
		/// two entries. Example: with 10 images up = 10 and down = 11. Each column then shows the
		/// arrow for its sort order, or none.
		/// </summary>
		private void UpdateTexts()
		{
			fileListView.SmallImageList.Images.Add(ResourceHelper.LoadBitmap("imgArrowUp16"));
			arrowUpImageIndex = fileListView.SmallImageList.Images.Count - 1;
			fileListView.SmallImageList.Images.Add(ResourceHelper.LoadBitmap("imgArrowDown16"));
			arrowDownImageIndex = fileListView.SmallImageList.Images.Count - 1;
			
			// Relies on sortOrders having exactly one entry per column, as the constructor sets
			// up.
			for (int c = 0; c < fileListView.Columns.Count; c++)
			{
				fileListView.Columns[c].ImageIndex = -1;
				if (sortOrders[c] == SortOrder.Ascending)
				{
					fileListView.Columns[c].ImageIndex = arrowUpImageIndex;
				}
				else if (sortOrders[c] == SortOrder.Descending)
				{
					fileListView.Columns[c].ImageIndex = arrowDownImageIndex;
				}
				else
				{
					fileListView.Columns[c].ImageIndex = -1;
				}
			}
			
			fileListView.Refresh();
		}
		#endregion

		#region ListBarMyComputer_Click
		private void ListBarMyComputer_Click(Object sender, EventArgs e)
		{
			SetMode(false);
			fileListView.SetCurrentFolder(Shell32Api.ShellSpecialFolderType.Drives);
			UpdateTexts();
		}
		#endregion
		
		#region ListBarCatalog_Click
		private void ListBarCatalog_Click(Object sender, EventArgs e)
		{
			SetMode(false);
			fileListView.CurrentPath = GlobalConfig.CatalogPath;
			UpdateTexts();
		}
		#endregion
		
		#region ListBarCatalogFiles_Click
		/// <summary>
		/// Without a category or a resolvable registry entry the folder stays unchanged, but the
		/// arrows are still refreshed.
		/// </summary>
		private void ListBarCatalogFiles_Click(Object sender, EventArgs e)
		{
			SetMode(false);
			IORegister ioRegister = GetIORegister();
			if (this.fileTypeCategory != null)
			{
				fileListView.CurrentPath = fileTypeCategory.DefaultPaths.GetDefaultPath();
			}
			else if (ioRegister != null)
			{
				fileListView.CurrentPath = ioRegister.DefaultPaths.GetDefaultPath();
			}
			UpdateTexts();
		}
		#endregion
		
		#region ListBarMyFiles_Click
		private void ListBarMyFiles_Click(Object sender, EventArgs e)
		{
			SetMode(false);
			IORegister ioRegister = GetIORegister();
			if (this.fileTypeCategory != null)
			{
				fileListView.CurrentPath = fileTypeCategory.DefaultPaths.GetUserPath();
			}
			else if (ioRegister != null)
			{
				fileListView.CurrentPath = ioRegister.DefaultPaths.GetUserPath();
			}
			UpdateTexts();
		}
		#endregion
		
		#region ListBarFavs_Click
		/// <summary>
		/// Only switches to the favorites list; it does not navigate.
		/// </summary>
		private void ListBarFavs_Click(Object sender, EventArgs e)
		{
			SetMode(true);
		}
		#endregion

		#region DirUp_Click
		private void DirUp_Click(Object sender, EventArgs e)
		{
			fileListView.InvokeDirUp();
		}
		#endregion
		
		#region Small_Click
		/// <summary>
		/// Toggles Details and LargeItems; any other view goes to Details. Double buffering is
		/// enabled again after each switch.
		/// </summary>
		private void Small_Click(Object sender, EventArgs e)
		{
			if (fileListView.CatalogView == CatalogViewType.Details)
			{
				fileListView.CatalogView = CatalogViewType.LargeItems;
				fileListView.EnableDoubleBuffering();
			}
			else
			{
				fileListView.CatalogView = CatalogViewType.Details;
				fileListView.EnableDoubleBuffering();
			}
		}
		#endregion
		
		#region DirNew_Click
		/// <summary>
		/// Characters from GetInvalidPathChars are replaced with '_', for example a|b becomes a_b.
		/// The directory separator is not among them, so a name containing it creates nested
		/// folders. A failure is only logged, and the list is refreshed only on success.
		/// </summary>
		private void DirNew_Click(Object sender, EventArgs e)
		{
			EditTextDialog textDialog = new EditTextDialog(ResourceHelper.GetString("strInitialNewFolderName"));
			textDialog.Title = ResourceHelper.GetString("strCreateFolder");
			if (textDialog.ShowDialog() == DialogResult.OK)
			{
				string path = textDialog.CurrentValue;
				foreach (char inv in Path.GetInvalidPathChars())
				{
					if (path.IndexOf(inv) >= 0)
					{
						path = path.Replace(inv, (char)'_');
					}
				}
				// The folder is checked only after the name dialog, so with no current folder the
				// typed name is discarded.
				if (String.IsNullOrEmpty(fileListView.CurrentPath))
				{
					MessageBox.Show(this, ResourceHelper.GetString("msgNoValidFolder"),
						ResourceHelper.GetString("strCreateFolder"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					return;
				}
				try
				{
					Directory.CreateDirectory(Path.Combine(fileListView.CurrentPath, path));
				}
				catch (Exception ex) 
				{
					Logging.Log(this, "btnDirNew_Click", ex.Message, LoggingType.Error);
					return;
				}
				fileListView.UpdateListView();
			}
		}
		#endregion
		
		#region ShowPdf_Click
		private void ShowPdf_Click(Object sender, EventArgs e)
		{
			// The PDF shares chosenFile's folder and name; ShowPdf_Click checks existence again,
			// because the file may have gone since the button was enabled.
			string pdf = Path.ChangeExtension(chosenFile, ".pdf");
			if (File.Exists(pdf))
			{
				Process.Start(pdf);
			}
		}
		#endregion
		
		#region Favorites_Click
		/// <summary>
		/// Adds the current folder to the registry entry's favorites. A path already present is
		/// refused with a message. With no registry entry or no current folder it does nothing.
		/// </summary>
		private void Favorites_Click(Object sender, EventArgs e)
		{
			IORegister ioRegister = GetIORegister();
			if (ioRegister == null)
			{
				return;
			}
			if (String.IsNullOrEmpty(fileListView.CurrentPath))
			{
				return;
			}
			if (ioRegister.FavPaths.ContainsPath(fileListView.CurrentPath))
			{
				MessageBox.Show(this, ResourceHelper.GetString("msgPathAlreadyFav"),
					ResourceHelper.GetString("tipFav"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
			else
			{
				ioRegister.FavPaths.AddPath(fileListView.CurrentPath);
				favListBox.UpdateFavs();
			}
		}
		#endregion
		
		#region DropDownChanged
		/// <summary>
		/// Applies the chosen filter to the list and takes the loader (open) or the writer (save)
		/// from the same item. A subclass implementing ICyDialogOptionsProvider is then asked to
		/// refresh its grid.
		/// </summary>
		private void DropDownChanged(Object sender, EventArgs e)
		{
			this.fileListView.Filter = ((FileFilterComboItem)filterComboBox.SelectedItem).FileType;
			
			if (this is CyOpenFileDialog)
			{
				this.du = ((FileFilterComboItem)filterComboBox.SelectedItem).Loader;
			}
			if (this is CySaveFileDialog)
			{
				this.dw = ((FileFilterComboItem)filterComboBox.SelectedItem).Writer;
			}

			ICyDialogOptionsProvider provider = this as ICyDialogOptionsProvider;
			if (provider != null)
			{
				provider.UpdateGrid();
			}
		}
		#endregion
		
		#region CheckBoxPreview_CheckedChanged
		private void CheckBoxPreview_CheckedChanged(Object sender, EventArgs e)
		{
			Reset();
		}
		#endregion

		#region FavListBox_DoubleClick
		/// <summary>
		/// An existing folder selects My Computer in the side bar, opens that folder and leaves
		/// favorites mode. For a missing folder the user may remove it from the favorites.
		/// </summary>
		private void FavListBox_DoubleClick(Object sender, EventArgs e)
		{
			FavListBoxItem favListBoxItem = favListBox.SelectedItem as FavListBoxItem;
			if (favListBoxItem == null)
			{
				return;
			}
			if (Directory.Exists(favListBoxItem.ItemPath))
			{
				itemMyComputer.SelectItem();
				fileListView.CurrentPath = favListBoxItem.ItemPath;
				SetMode(false);
				return;
			}
			if (MessageBox.Show(this, ResourceHelper.GetString("msgPathDoesntExist"),
				itemFavs.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
			{
				IORegister ioRegister = GetIORegister();
				if (ioRegister != null)
				{
					ioRegister.FavPaths.RemovePath(favListBoxItem.ItemPath);
					favListBox.UpdateFavs();
				}
			}
		}
		#endregion
		
		#region Initialize
		/// <summary>
		/// EN: Set the file the user has chosen to <c>path</c>.
		/// </summary>
		protected void SetChosenFile(string path)
		{
			chosenFile = path;
		}

		/// <summary>
		/// EN: Change the the operational mode of the dialog. If <c>favMode</c> is true,
		/// the list of favorized paths will appear.
		/// </summary>
		protected void SetMode(bool favMode)
		{
			// Calling it for the mode already shown does nothing. Otherwise it swaps the list and
			// the favorites box and toggles the new-folder and up buttons.
			if (favMode && favListBox.Visible == true)
			{
				return;
			}
			if (!favMode && favListBox.Visible == false)
			{
				return;
			}
			
			fileListView.Visible = !favMode;
			favListBox.Visible = favMode;
			dirNewButton.Enabled = !favMode;
			dirUpButton.Enabled = !favMode;
		}

		/// <summary>
		/// The ID is used only when the type is Unknown and the ID is zero or more; otherwise the
		/// lookup goes by type. Any exception from the lookup is logged and gives null, which every
		/// caller checks.
		/// </summary>
		protected IORegister GetIORegister()
		{
			IORegister v;
			try
			{
				if (this.initialFileType == CyFileType.Unknown && this.initialFileTypeID >= 0)
				{
					v = IOManager.IORegistry[this.initialFileTypeID];
				}
				else
				{
					v = IOManager.IORegistry[this.initialFileType];
				}
			}
			catch (Exception ex)
			{
				v = null;
				Logging.Log(this, ex);
			}
			return v;
		}
		
		/// <summary>
		/// Appends the selected filter's DefaultExtension to the full path; with no file type on
		/// the selected item the path is returned unchanged.
		/// </summary>
		private string AddDefaultExtension(string path)
		{
			IFileTypeDescription fileType = ((FileFilterComboItem)filterComboBox.SelectedItem).FileType;
			if (fileType != null)
			{
				return path + fileType.DefaultExtension;
			}
			return path;
		}
		#endregion
		
		#region Reset
		/// <summary>
		/// Enables or disables the whole preview pane as one group, and copies or clears the name
		/// and details captions to match.
		/// </summary>
		private void Reset()
		{
			// The preview counts as on only when the checkbox is both enabled and checked. PreviewEnabled
			// sets both together.
			if (previewCheckBox.Enabled == true && previewCheckBox.Checked == true)
			{
				//
				// Preview enabled
				previewGroupBox.Enabled   = true;
				previewPictureBox.Enabled   = true;
				nameLabel.Enabled   = true;
				nameValueLabel.Enabled   = true;
				detailsLabel.Enabled   = true;
				detailsValueLabel.Enabled   = true;
				previewPictureBox.ShowPreview = true;
				// label captions
				nameValueLabel.Text = previewPictureBox.PreviewName;
				detailsValueLabel.Text = previewPictureBox.PreviewDescription;
			}
			else
			{
				//
				// Preview disabled
				previewGroupBox.Enabled   = false;
				previewPictureBox.Enabled   = false;
				nameLabel.Enabled   = false;
				nameValueLabel.Enabled   = false;
				detailsLabel.Enabled   = false;
				detailsValueLabel.Enabled   = false;
				previewPictureBox.ShowPreview = false;
				// label captions
				nameValueLabel.Text = String.Empty;
				detailsValueLabel.Text = String.Empty;
			}
		}
		#endregion
		
		#region InitializeComponent
		/// <summary>
		/// Required method for Designer support - do not modify the contents of this method with the code editor.
		/// </summary>
		private new void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CyFileDialog));
			this.fileListView = new Torvolio.CyGUI.Controls.CatalogListView(this.components);
			this.titleColumn = new System.Windows.Forms.ColumnHeader();
			this.dateColumn = new System.Windows.Forms.ColumnHeader();
			this.sizeColumn = new System.Windows.Forms.ColumnHeader();
			this.favListBox = new Torvolio.WelneRel.Controls.FavListBox();
			this.listBar = new Torvolio.CyGUI.Base.CyListBar();
			this.itemDesktop = new Torvolio.CyGUI.Base.CyListBarItem();
			this.itemMyComputer = new Torvolio.CyGUI.Base.CyListBarItem();
			this.itemCatalog = new Torvolio.CyGUI.Base.CyListBarItem();
			this.itemCatalogFiles = new Torvolio.CyGUI.Base.CyListBarItem();
			this.itemMyFiles = new Torvolio.CyGUI.Base.CyListBarItem();
			this.itemFavs = new Torvolio.CyGUI.Base.CyListBarItem();
			this.itemNetwork = new Torvolio.CyGUI.Base.CyListBarItem();
			this.pathLabel = new System.Windows.Forms.Label();
			this.pathValueLabel = new Torvolio.CyGUI.Controls.PathLabel();
			this.previewGroupBox = new System.Windows.Forms.GroupBox();
			this.nameValueLabel = new System.Windows.Forms.Label();
			this.nameLabel = new System.Windows.Forms.Label();
			this.previewPictureBox = new Torvolio.CyGUI.Controls.PreviewPictureBox();
			this.detailsValueLabel = new System.Windows.Forms.Label();
			this.detailsLabel = new System.Windows.Forms.Label();
			this.filterComboBox = new System.Windows.Forms.ComboBox();
			this.previewCheckBox = new System.Windows.Forms.CheckBox();
			this.fileComboBox = new Torvolio.CyGUI.Controls.AutoCompleteComboBox();
			this.showPdfButton = new System.Windows.Forms.Button();
			this.dirUpButton = new System.Windows.Forms.Button();
			this.smallButton = new System.Windows.Forms.Button();
			this.dirNewButton = new System.Windows.Forms.Button();
			this.favButton = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.fileListView)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.listBar)).BeginInit();
			this.listBar.SuspendLayout();
			this.previewGroupBox.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.previewPictureBox)).BeginInit();
			this.SuspendLayout();
			// 
			// fileListView
			// 
			resources.ApplyResources(this.fileListView, "fileListView");
			this.fileListView.AllowDrop = true;
			this.fileListView.AutoUpdate = true;
			this.fileListView.CatalogView = Torvolio.CyGUI.Controls.CatalogViewType.Details;
			this.fileListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.titleColumn,
            this.dateColumn,
            this.sizeColumn});
			this.fileListView.DisplayFilter = null;
			this.fileListView.Name = "fileListView";
			this.fileListView.ShowFileNameAsItemText = true;
			this.fileListView.ShowItemToolTips = true;
			this.fileListView.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.fileListView.ItemDoubleClick += new Torvolio.CyGUI.Controls.CatalogItemEventHandler(this.ListView_ItemDoubleClick);
			this.fileListView.CurrenPathChanged += new Torvolio.CyGUI.Controls.CatalogPathEventHandler(this.CurrenPathChanged);
			this.fileListView.ListViewUpdated += new System.EventHandler(this.ListView_Updated);
			this.fileListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.CataloglistView_ColumnClick);
			this.fileListView.SelectedIndexChanged += new System.EventHandler(this.ListView_SelectedIndexChanged);
			// 
			// titleColumn
			// 
			resources.ApplyResources(this.titleColumn, "chTitle");
			// 
			// dateColumn
			// 
			resources.ApplyResources(this.dateColumn, "chDate");
			// 
			// sizeColumn
			// 
			resources.ApplyResources(this.sizeColumn, "chSize");
			// 
			// favListBox
			// 
			this.favListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.favListBox.FormattingEnabled = true;
			resources.ApplyResources(this.favListBox, "favListBox");
			this.favListBox.Name = "favListBox";
			this.favListBox.DoubleClick += new System.EventHandler(this.FavListBox_DoubleClick);
			// 
			// listBar
			// 
			resources.ApplyResources(this.listBar, "listBar");
			this.listBar.ImageList = null;
			this.listBar.Items.AddRange(new Torvolio.CyGUI.Base.CyListBarItem[] {
            this.itemDesktop,
            this.itemMyComputer,
            this.itemCatalog,
            this.itemCatalogFiles,
            this.itemMyFiles,
            this.itemFavs,
            this.itemNetwork});
			this.listBar.Name = "listBar";
			// 
			// itemDesktop
			// 
			this.itemDesktop.Images.Focus = -1;
			this.itemDesktop.Images.FocusImage = null;
			this.itemDesktop.Images.Normal = -1;
			this.itemDesktop.Images.NormalImage = ((System.Drawing.Image)(resources.GetObject("resource.NormalImage")));
			this.itemDesktop.Images.Selected = -1;
			this.itemDesktop.Images.SelectedImage = null;
			resources.ApplyResources(this.itemDesktop, "itemDesktop");
			this.itemDesktop.Name = "itemDesktop";
			this.itemDesktop.Click += new System.EventHandler(this.ListBarDesktop_Click);
			// 
			// itemMyComputer
			// 
			this.itemMyComputer.Images.Focus = -1;
			this.itemMyComputer.Images.FocusImage = null;
			this.itemMyComputer.Images.Normal = -1;
			this.itemMyComputer.Images.NormalImage = ((System.Drawing.Image)(resources.GetObject("resource.NormalImage1")));
			this.itemMyComputer.Images.Selected = -1;
			this.itemMyComputer.Images.SelectedImage = null;
			resources.ApplyResources(this.itemMyComputer, "itemMyComputer");
			this.itemMyComputer.Name = "itemMyComputer";
			this.itemMyComputer.Click += new System.EventHandler(this.ListBarMyComputer_Click);
			// 
			// itemCatalog
			// 
			this.itemCatalog.Images.Focus = -1;
			this.itemCatalog.Images.FocusImage = null;
			this.itemCatalog.Images.Normal = -1;
			this.itemCatalog.Images.NormalImage = ((System.Drawing.Image)(resources.GetObject("resource.NormalImage2")));
			this.itemCatalog.Images.Selected = -1;
			this.itemCatalog.Images.SelectedImage = null;
			resources.ApplyResources(this.itemCatalog, "itemCatalog");
			this.itemCatalog.Name = "itemCatalog";
			this.itemCatalog.Click += new System.EventHandler(this.ListBarCatalog_Click);
			// 
			// itemCatalogFiles
			// 
			this.itemCatalogFiles.Images.Focus = -1;
			this.itemCatalogFiles.Images.FocusImage = null;
			this.itemCatalogFiles.Images.Normal = -1;
			this.itemCatalogFiles.Images.NormalImage = ((System.Drawing.Image)(resources.GetObject("resource.NormalImage3")));
			this.itemCatalogFiles.Images.Selected = -1;
			this.itemCatalogFiles.Images.SelectedImage = null;
			resources.ApplyResources(this.itemCatalogFiles, "itemCatalogFiles");
			this.itemCatalogFiles.Name = "itemCatalogFiles";
			this.itemCatalogFiles.Click += new System.EventHandler(this.ListBarCatalogFiles_Click);
			// 
			// itemMyFiles
			// 
			this.itemMyFiles.Images.Focus = -1;
			this.itemMyFiles.Images.FocusImage = null;
			this.itemMyFiles.Images.Normal = -1;
			this.itemMyFiles.Images.NormalImage = ((System.Drawing.Image)(resources.GetObject("resource.NormalImage4")));
			this.itemMyFiles.Images.Selected = -1;
			this.itemMyFiles.Images.SelectedImage = null;
			resources.ApplyResources(this.itemMyFiles, "itemMyFiles");
			this.itemMyFiles.Name = "itemMyFiles";
			this.itemMyFiles.Click += new System.EventHandler(this.ListBarMyFiles_Click);
			// 
			// itemFavs
			// 
			this.itemFavs.Images.Focus = -1;
			this.itemFavs.Images.FocusImage = null;
			this.itemFavs.Images.Normal = -1;
			this.itemFavs.Images.NormalImage = ((System.Drawing.Image)(resources.GetObject("resource.NormalImage5")));
			this.itemFavs.Images.Selected = -1;
			this.itemFavs.Images.SelectedImage = null;
			resources.ApplyResources(this.itemFavs, "itemFavs");
			this.itemFavs.Name = "itemFavs";
			this.itemFavs.Click += new System.EventHandler(this.ListBarFavs_Click);
			// 
			// itemNetwork
			// 
			this.itemNetwork.Images.Focus = -1;
			this.itemNetwork.Images.FocusImage = null;
			this.itemNetwork.Images.Normal = -1;
			this.itemNetwork.Images.NormalImage = null;
			this.itemNetwork.Images.Selected = -1;
			this.itemNetwork.Images.SelectedImage = null;
			resources.ApplyResources(this.itemNetwork, "itemNetwork");
			this.itemNetwork.Name = "itemNetwork";
			this.itemNetwork.Click += new System.EventHandler(this.ListBarNetwork_Click);
			// 
			// pathLabel
			// 
			resources.ApplyResources(this.pathLabel, "lblPath");
			this.pathLabel.Name = "lblPath";
			// 
			// pathValueLabel
			// 
			resources.ApplyResources(this.pathValueLabel, "lblPathValue");
			this.pathValueLabel.Name = "lblPathValue";
			// 
			// previewGroupBox
			// 
			resources.ApplyResources(this.previewGroupBox, "grpPreview");
			this.previewGroupBox.Controls.Add(this.nameValueLabel);
			this.previewGroupBox.Controls.Add(this.nameLabel);
			this.previewGroupBox.Controls.Add(this.previewPictureBox);
			this.previewGroupBox.Controls.Add(this.detailsValueLabel);
			this.previewGroupBox.Controls.Add(this.detailsLabel);
			this.previewGroupBox.Name = "grpPreview";
			this.previewGroupBox.TabStop = false;
			// 
			// nameValueLabel
			// 
			resources.ApplyResources(this.nameValueLabel, "lblNameValue");
			this.nameValueLabel.Name = "lblNameValue";
			// 
			// nameLabel
			// 
			resources.ApplyResources(this.nameLabel, "lblName");
			this.nameLabel.Name = "lblName";
			// 
			// previewPictureBox
			// 
			resources.ApplyResources(this.previewPictureBox, "picPreview");
			this.previewPictureBox.BorderShadowColor = System.Drawing.Color.Empty;
			this.previewPictureBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
			this.previewPictureBox.DefaultImage = ((System.Drawing.Image)(resources.GetObject("picPreview.DefaultImage")));
			this.previewPictureBox.ImageTransparentColor = System.Drawing.Color.Transparent;
			this.previewPictureBox.Name = "picPreview";
			this.previewPictureBox.PreviewDescription = "";
			this.previewPictureBox.PreviewImage = null;
			this.previewPictureBox.PreviewName = "";
			this.previewPictureBox.ShowPreview = true;
			// 
			// detailsValueLabel
			// 
			resources.ApplyResources(this.detailsValueLabel, "lblDetailsValue");
			this.detailsValueLabel.Name = "lblDetailsValue";
			// 
			// detailsLabel
			// 
			resources.ApplyResources(this.detailsLabel, "lblDetails");
			this.detailsLabel.Name = "lblDetails";
			// 
			// filterComboBox
			// 
			resources.ApplyResources(this.filterComboBox, "cboFilter");
			this.filterComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.filterComboBox.Name = "cboFilter";
			this.filterComboBox.SelectedIndexChanged += new System.EventHandler(this.DropDownChanged);
			// 
			// previewCheckBox
			// 
			resources.ApplyResources(this.previewCheckBox, "chkPreview");
			this.previewCheckBox.Name = "chkPreview";
			this.previewCheckBox.CheckedChanged += new System.EventHandler(this.CheckBoxPreview_CheckedChanged);
			// 
			// fileComboBox
			// 
			resources.ApplyResources(this.fileComboBox, "cboFile");
			this.fileComboBox.Name = "cboFile";
			// 
			// showPdfButton
			// 
			this.showPdfButton.FlatAppearance.BorderSize = 0;
			resources.ApplyResources(this.showPdfButton, "btnShowPdf");
			this.showPdfButton.Name = "btnShowPdf";
			this.showPdfButton.TabStop = false;
			this.showPdfButton.UseVisualStyleBackColor = true;
			this.showPdfButton.Click += new System.EventHandler(this.ShowPdf_Click);
			// 
			// dirUpButton
			// 
			this.dirUpButton.FlatAppearance.BorderSize = 0;
			resources.ApplyResources(this.dirUpButton, "btnDirUp");
			this.dirUpButton.Name = "btnDirUp";
			this.dirUpButton.TabStop = false;
			this.dirUpButton.Click += new System.EventHandler(this.DirUp_Click);
			// 
			// smallButton
			// 
			this.smallButton.FlatAppearance.BorderSize = 0;
			resources.ApplyResources(this.smallButton, "btnSmall");
			this.smallButton.Name = "btnSmall";
			this.smallButton.TabStop = false;
			this.smallButton.Click += new System.EventHandler(this.Small_Click);
			// 
			// dirNewButton
			// 
			this.dirNewButton.FlatAppearance.BorderSize = 0;
			resources.ApplyResources(this.dirNewButton, "btnDirNew");
			this.dirNewButton.Name = "btnDirNew";
			this.dirNewButton.TabStop = false;
			this.dirNewButton.UseVisualStyleBackColor = true;
			this.dirNewButton.Click += new System.EventHandler(this.DirNew_Click);
			// 
			// favButton
			// 
			this.favButton.FlatAppearance.BorderSize = 0;
			resources.ApplyResources(this.favButton, "btnFav");
			this.favButton.Name = "btnFav";
			this.favButton.TabStop = false;
			this.favButton.UseVisualStyleBackColor = true;
			this.favButton.Click += new System.EventHandler(this.Favorites_Click);
			// 
			// CyFileDialog
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Control;
			this.Controls.Add(this.favButton);
			this.Controls.Add(this.dirNewButton);
			this.Controls.Add(this.smallButton);
			this.Controls.Add(this.dirUpButton);
			this.Controls.Add(this.showPdfButton);
			this.Controls.Add(this.fileComboBox);
			this.Controls.Add(this.previewCheckBox);
			this.Controls.Add(this.filterComboBox);
			this.Controls.Add(this.previewGroupBox);
			this.Controls.Add(this.pathValueLabel);
			this.Controls.Add(this.pathLabel);
			this.Controls.Add(this.listBar);
			this.Controls.Add(this.fileListView);
			this.Controls.Add(this.favListBox);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
			this.Name = "CyFileDialog";
			this.Activated += new System.EventHandler(this.FileDialog_Activate);
			this.Layout += new System.Windows.Forms.LayoutEventHandler(this.FileDialog_Layout);
			this.Controls.SetChildIndex(this.favListBox, 0);
			this.Controls.SetChildIndex(this.fileListView, 0);
			this.Controls.SetChildIndex(this.listBar, 0);
			this.Controls.SetChildIndex(this.pathLabel, 0);
			this.Controls.SetChildIndex(this.pathValueLabel, 0);
			this.Controls.SetChildIndex(this.previewGroupBox, 0);
			this.Controls.SetChildIndex(this.filterComboBox, 0);
			this.Controls.SetChildIndex(this.previewCheckBox, 0);
			this.Controls.SetChildIndex(this.fileComboBox, 0);
			this.Controls.SetChildIndex(this.showPdfButton, 0);
			this.Controls.SetChildIndex(this.dirUpButton, 0);
			this.Controls.SetChildIndex(this.smallButton, 0);
			this.Controls.SetChildIndex(this.dirNewButton, 0);
			this.Controls.SetChildIndex(this.favButton, 0);
			((System.ComponentModel.ISupportInitialize)(this.fileListView)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.listBar)).EndInit();
			this.listBar.ResumeLayout(false);
			this.previewGroupBox.ResumeLayout(false);
			this.previewGroupBox.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.previewPictureBox)).EndInit();
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Clicking the sorted column again flips Ascending to Descending; a column in None or
		/// Descending order becomes Ascending. All other columns go back to None and lose their
		/// arrow. Example: clicking column 1 twice gives Ascending, then Descending; clicking
		/// column 2 next resets column 1 to None.
		/// </summary>
		private void CataloglistView_ColumnClick(Object sender, ColumnClickEventArgs e)
		{
			ColumnSorter listViewItemSorter = new ColumnSorter();
			listViewItemSorter.Col = e.Column;
			listViewItemSorter.Order = sortOrders[e.Column];
			for (int i = 0; i < fileListView.Columns.Count; i++)
			{
				fileListView.Columns[i].ImageIndex = -1;
				if (i != e.Column)
				{
					sortOrders[i] = SortOrder.None;
				}
			}
			if (sortOrders[e.Column] == SortOrder.Ascending)
			{
				sortOrders[e.Column] = SortOrder.Descending;
				fileListView.Columns[e.Column].ImageIndex = arrowDownImageIndex;
			}
			else
			{
				sortOrders[e.Column] = SortOrder.Ascending;
				fileListView.Columns[e.Column].ImageIndex = arrowUpImageIndex;
			}
			fileListView.ListViewItemSorter = listViewItemSorter;
			fileListView.Sorting = sortOrders[e.Column];
			fileListView.Sort();
			int topCount = 0;
			// Sorting is set back to None after Sort, because a ListView with sorting on re-sorts
			// inserted items, which would undo the moves below.
			fileListView.Sorting = SortOrder.None;
			// After sorting, the parent-folder entry goes to index 0 and the folders follow it in
			// their sorted order, ahead of all files. topCount counts how many entries are already
			// placed at the top.
			for (int j = 0; j < fileListView.Items.Count; j++)
			{
				CatalogListViewItem catalogListViewItem = (CatalogListViewItem)fileListView.Items[j];
				if (catalogListViewItem.IsDirUp)
				{
					fileListView.Items.Remove(catalogListViewItem);
					fileListView.Items.Insert(0, catalogListViewItem);
					topCount++;
				}
				else if (catalogListViewItem.IsDir)
				{
					fileListView.Items.Remove(catalogListViewItem);
					fileListView.Items.Insert(topCount++, catalogListViewItem);
				}
			}
			fileListView.Refresh();
		}

		/// <summary>
		/// The network item only leaves favorites mode and does not navigate.
		/// </summary>
		private void ListBarNetwork_Click(Object sender, EventArgs e)
		{
			SetMode(false);
		}
		#endregion
	}
}
