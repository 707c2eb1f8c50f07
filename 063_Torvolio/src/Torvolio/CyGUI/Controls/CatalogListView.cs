/*
 * A Windows Forms list view that browses one folder at a time, either a real directory or a shell
 * special folder, and lists its subfolders and the files that pass the type filters. Navigation
 * goes through CurrentPath, SetCurrentFolder, InvokeDirUp, SelectItem or double-click/Return; each
 * of these can call UpdateListView, which fires CurrenPathChanging/CurrenPathChanged around the
 * rebuild where the code raises them. A rebuild re-enumerates the folder through Shell32 and
 * reloads the folder's "images.dat" into an in-memory image database that other lists query
 * through the internal On* methods. OnImageDataChanged and OnImageDataAssign write image metadata
 * back to "images.dat", and rebuild the list when they were called for this list. Between
 * BeginInit and EndInit, property setters only store values, and EndInit performs a single
 * rebuild.
 */
using System;
using System.Globalization;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Globalization;
using Torvolio.CyGUI.Controls.Design;
using Torvolio.PrilaZo.Win32;
using Shell32;
using IO = System.IO;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Class representing a ListView to select and open project files.
	/// </summary>
	[Designer(typeof(CatalogListViewDesigner))]
	[ToolboxItem(true)]
	public class CatalogListView : ListView, ISupportInitialize
	{
		// State
		private CatalogThumbnailCache catalogImageCache;

		/// <summary>
		/// True between BeginInit and EndInit; while set, the path, view and filter setters store
		/// their value without rebuilding or raising events.
		/// </summary>
		private bool fActivated;
		private bool fAutoUpdate = true;
		/// <summary>
		/// The folder currently listed; navigation mutates this object in place rather than
		/// replacing it.
		/// </summary>
		private FileSystemFolder fActiveFolder = new FileSystemFolder();
		private IFileTypeDescription fCurrentFilter;
		private IFileTypeDescriptionList fCurrentFilterList;
		/// <summary>
		/// Cloned contents of the active folder's "images.dat", keyed by lower-cased file name;
		/// null when the folder is virtual, has no such file, or the file failed to read.
		/// </summary>
		private ImageDatabase fImageDatabase;
		private readonly FileSystemFolder fRootFolder = new FileSystemFolder();
		/// <summary>
		/// Notified before and after each rebuild through InitializeBeforeRebuildListView and
		/// StartAfterRebuildListView.
		/// </summary>
		private CyImageObserver fTempImageList;

		private ImageList fSmallImageList;
		private ImageList fLargeImageList;
		private ImageList fToolbarSmallImageList;
		private ImageList fToolbarLargeImageList;
		private ImageList fToolbarStateImageList;

		// Static configuration
		private Container components = null;

		/// <summary>
		/// Applied to files only, after the extension filters; when null, every file that passes
		/// those filters is shown.
		/// </summary>
		public ICatalogFilter DisplayFilter { get; set; }

		// Designtime properties

		[Category("CatalogListView")]
		[Description("Occurs when an item is double clicked."), ]
		public event CatalogItemEventHandler ItemDoubleClick;

		/// <summary>
		/// Raised before the rebuild, with the same args object later passed to CurrenPathChanged;
		/// its Folder is the already-moved active folder.
		/// </summary>
		[Description("Occurs when the current path is going to change.")]
		[Category("CatalogListView")]
		public event CatalogPathEventHandler CurrenPathChanging;

		[Description("Occurs when the current path has changed.")]
		[Category("CatalogListView"), ]
		public event CatalogPathEventHandler CurrenPathChanged;

		[Category("CatalogListView")]
		[Description("Occurs when the list view starts being rebuild/updated.")]
		public event EventHandler ListViewUpdating;

		[Category("CatalogListView")]
		[Description("Occurs when the list view has been rebuild/updated.")]
		public event EventHandler ListViewUpdated;

		[DefaultValue("")]
		[Description("The current path shown in this ListView.")]
		[Category("Paths")]
		[Browsable(true)]
		public virtual string CurrentPath
		{
			get
			{
				return this.fActiveFolder.Path;
			}
			// Case-insensitive no-op check, then a silent ignore of paths that do not exist, so an
			// invalid value leaves the old path in place without any error.
			set
			{
				if(String.Compare(this.fActiveFolder.Path, value, true) == 0)
				{
					return;
				}
				if(!IO.Directory.Exists(value))
				{
					return;
				}
				this.fActiveFolder.Path = value;
				// During initialisation the new path is only stored; no events fire for it, and
				// EndInit later rebuilds without raising path events.
				if(!this.fActivated)
				{
					CatalogPathEventArgs args = new CatalogPathEventArgs(this.fActiveFolder);
					FireCurrenPathChanging(args);
					if(this.fAutoUpdate)
					{
						this.UpdateListView();
					}
					FireCurrenPathChanged(args);
				}
			}
		}

		[Description("The root path of this ListView.")]
		[Category("Paths")]
		[Browsable(true)]
		[DefaultValue("")]
		public virtual string RootPath
		{
			get
			{
				return this.fRootFolder.Path;
			}
			// Unlike CurrentPath, a root change raises no path events; it rebuilds only outside
			// initialisation and when AutoUpdate is on.
			set
			{
				if(String.Compare(this.fRootFolder.Path, value, true) == 0)
				{
					return;
				}
				if(!IO.Directory.Exists(value))
				{
					return;
				}
				this.fRootFolder.Path = value;
				if(!this.fActivated && this.AutoUpdate)
				{
					this.UpdateListView();
				}
			}
		}

		[Browsable(false)]
		public bool IsRoot
		{
			get
			{
				return this.fActiveFolder == this.fRootFolder;
			}
		}

		[Browsable(true)]
		[Description("The view type of this ListView.")]
		[Category("Behaviour")]
		public CatalogViewType CatalogView
		{
			// Maps View.List to SmallItems and View.Details to Details; every other View,
			// including SmallIcon and Tile, reads back as LargeItems.
			get
			{
				if(this.View == View.List)
				{
					return CatalogViewType.SmallItems;
				}
				if(this.View == View.Details)
				{
					return CatalogViewType.Details;
				}
				return CatalogViewType.LargeItems;
			}
			set
			{
				if((int) this.View == (int) value)
				{
					return;
				}

				// Large icons are top-aligned; small items and details use left alignment.
				if(value == CatalogViewType.SmallItems)
				{
					this.View = View.List;
					this.Alignment = ListViewAlignment.Left;
				}
				else if(value == CatalogViewType.LargeItems)
				{
					this.View = View.LargeIcon;
					this.Alignment = ListViewAlignment.Top;
				}
				else
				{
					this.View = View.Details;
					this.Alignment = ListViewAlignment.Left;
				}

				if(!this.fActivated && this.AutoUpdate)
				{
					this.UpdateListView();
				}
			}
		}

		/// <summary>
		/// Gates the rebuilds triggered by the path, view and filter setters and by
		/// SetCurrentFolder; InvokeDirUp, double-click, EndInit and the image-data methods rebuild
		/// regardless.
		/// </summary>
		[Browsable(false)]
		public bool AutoUpdate
		{
			get
			{
				return this.fAutoUpdate;
			}
			set
			{
				if(this.fAutoUpdate == value)
				{
					return;
				}
				this.fAutoUpdate = value;
			}
		}

		[Category("Behaviour")]
		[Description("The current file type shown filtered in this ListView.")]
		[Browsable(false)]
		[DefaultValue((string) null)]
		public IFileTypeDescription Filter
		{
			get
			{
				return this.fCurrentFilter;
			}
			// Compared with ==, so assigning another description object that describes the same
			// types still triggers a rebuild.
			set
			{
				if(this.fCurrentFilter == value)
				{
					return;
				}
				this.fCurrentFilter = value;
				if(!this.fActivated && this.AutoUpdate)
				{
					this.UpdateListView();
				}
			}
		}

		[Browsable(false)]
		[Description("The current file type list shown filtered in this ListView.")]
		[DefaultValue((string) null)]
		[Category("Behaviour")]
		public IFileTypeDescriptionList FilterList
		{
			get
			{
				return this.fCurrentFilterList;
			}
			// When set, this list takes precedence over Filter in IsFileTypeVisible.
			set
			{
				if(this.fCurrentFilterList == value)
				{
					return;
				}
				this.fCurrentFilterList = value;
				if(!this.fActivated && this.fAutoUpdate)
				{
					this.UpdateListView();
				}
			}
		}

		[Browsable(true)]
		[Description("Indicating whether to show the item's filename as item text.")]
		[Category("Behaviour")]
		[DefaultValue(false)]
		public bool ShowFileNameAsItemText { get; set; }

		/// <summary>
		/// Culture id for the fallback lookup in OnGetItemDescription, taken from the en-GB
		/// culture.
		/// </summary>
		private static readonly int enUsLocaleId = new CultureInfo("en-GB").LCID;

		// Properties
		internal ImageList ToolbarSmallImageList
		{
			get
			{
				return this.fToolbarSmallImageList;
			}
		}

		internal ImageDatabase CurrenImageDatabase
		{
			get
			{
				return this.fImageDatabase;
			}
		}

		internal CatalogThumbnailCache CatalogImageCache
		{
			get
			{
				return this.catalogImageCache;
			}
		}

		/// <summary>
		/// Pixel size of the thumbnail image lists used in List/Details view (small) and LargeIcon
		/// view (large).
		/// </summary>
		public const int SmallImageWidth = 24;

		public const int SmallImageHeight = 24;

		public const int LargeImageWidth = 48;

		public const int LargeImageHeight = 48;

		/// <summary>
		/// Start index for disposing thumbnails in DisposeThumbnailLists; images below it are only
		/// cleared, not disposed.
		/// </summary>
		private const int DefaultItemOffset = 3;

		// Constructors
		public CatalogListView() : this((IContainer) null)
		{
		}

		/// <summary>
		/// Initializes a new instance of the ListView class.
		/// </summary>
		public CatalogListView(IContainer container)
		{
			//
			// Fix repaint problems
			//
			base.SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
			// Needed so OnNotifyMessage is called for this control's window messages.
			base.SetStyle(ControlStyles.EnableNotifyMessage, true);

			if(container != null)
			{
				container.Add(this);
			}

			this.InitializeComponent();
			this.InitializeListView();
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				this.DisposeImageLists();
				if(this.components != null)
				{
					this.components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		protected override void OnNotifyMessage(Message m)
		{
			// Messages with code 20 are not passed to the base handler; all others are.
			if(m.Msg != 20)
			{
				base.OnNotifyMessage(m);
			}
		}

		public void EnableDoubleBuffering()
		{
			// Change the extended style of the ListView to enable double buffering

			try
			{
				// Reading Handle creates the native window if it does not exist yet; the current
				// extended style is read so the bit below is ORed in without losing other style
				// bits.
				var Style = User32Api.SendMessage(Handle, User32Api.LVM_GETEXTENDEDLISTVIEWSTYLE, 0, 0);
				// LVS_EX_DOUBLEBUFFER
				Style |= 0x10000;
				User32Api.SendMessage(Handle, User32Api.LVM_SETEXTENDEDLISTVIEWSTYLE, 0, Style);
			}
			catch
			{
				// Fail quietly
			}
		}

		/// <summary>
		/// Fires both path events even when the special folder is unchanged; ignores fActivated, so
		/// it also fires during initialisation.
		/// </summary>
		public void SetCurrentFolder(Shell32Api.ShellSpecialFolderType specialFolderType)
		{
			fActiveFolder.SpecialFolderType = specialFolderType;
			var args = new CatalogPathEventArgs(fActiveFolder);
			FireCurrenPathChanging(args);
			if(fAutoUpdate)
			{
				UpdateListView();
			}
			FireCurrenPathChanged(args);
		}

		/// <summary>
		/// Only stores the root; no rebuild and no events.
		/// </summary>
		public void SetRootFolder(Shell32Api.ShellSpecialFolderType specialFolderType)
		{
			fRootFolder.SpecialFolderType = specialFolderType;
		}

		/// <summary>
		/// Moves up, rebuilds unconditionally, then reselects the folder just left; SelectItem
		/// finds it in the new listing when it is shown there.
		/// </summary>
		public void InvokeDirUp()
		{
			var previousPath = fActiveFolder.Path;
			fActiveFolder.MoveUpwards();
			var e = new CatalogPathEventArgs(fActiveFolder);
			FireCurrenPathChanging(e);
			UpdateListView();
			FireCurrenPathChanged(e);
			if(!string.IsNullOrEmpty(previousPath))
			{
				SelectItem(previousPath);
			}
		}

		/// <summary>
		/// First searches the current items; if the name is absent, navigates to the file's
		/// directory via CurrentPath and searches again. Example: "C:\a\b.x" not listed sets
		/// CurrentPath to "C:\a", which rebuilds only if AutoUpdate is on and no initialisation is
		/// running.
		/// </summary>
		public bool SelectItem(string fileName)
		{
			var selected = SelectByFileName(fileName);
			if(!selected)
			{
				var fileDir = IO.Path.GetDirectoryName(fileName);
				if(!string.IsNullOrEmpty(fileDir) && IO.Directory.Exists(fileDir))
				{
					CurrentPath = fileDir;
					selected = SelectByFileName(fileName);
				}
			}
			return selected;
		}

		public void UpdateListView()
		{
			UpdateListView(true);
		}

		/// <summary>
		/// Lookup key is the lower-cased file name. For this list the answer comes only from the
		/// cached database, so a missing entry returns null; for any other list the data is read
		/// from the file itself.
		/// </summary>
		public ImageData GetCurrentImageData(ListView activeListView, string filePath)
		{
			if(string.IsNullOrEmpty(filePath))
			{
				return null;
			}
			var name = IO.Path.GetFileName(filePath);
			if(string.IsNullOrEmpty(name))
			{
				return null;
			}
			name = name.ToLower();
			if(activeListView == this)
			{
				if(fImageDatabase != null && fImageDatabase.ContainsKey(name))
				{
					return fImageDatabase[name];
				}
			}
			else
			{
				return ImageData.ReadImageData(filePath, false);
			}
			return null;
		}

		/// <summary>
		/// Updates one entry of the folder's image database and rewrites "images.dat". For this
		/// list the change lands in fImageDatabase and the list is rebuilt; for another list the
		/// database is read from disk (or built from the folder) and updated there. Every exception
		/// inside the try is logged, not rethrown.
		/// </summary>
		public void OnImageDataChanged(ListView activeListView,
		                               string filePath, ImageData imageData)
		{
			if(imageData == null)
			{
				throw new BaseArgumentNullException("imageData");
			}
			var isMemoryList = activeListView == this;
			// Virtual folders have no directory to hold "images.dat", so changes for this list are
			// dropped there.
			if(isMemoryList && fActiveFolder.IsVirtual)
				return;

			var folerPath = IO.Path.GetDirectoryName(filePath);
			if(string.IsNullOrEmpty(folerPath) || !IO.Directory.Exists(folerPath))
			{
				return;
			}

			try
			{
				var imageFileDatabasePath = IO.Path.Combine(folerPath, "images.dat");
				var imageName = IO.Path.GetFileName(filePath);
				if(!string.IsNullOrEmpty(imageName))
				{
					imageName = imageName.ToLower();
				}
				if(string.IsNullOrEmpty(imageName))
				{
					return;
				}
				ImageDatabaseFile imageDatabase;
				if(isMemoryList)
				{
					if(fImageDatabase == null)
					{
						imageDatabase = new ImageDatabaseFile(folerPath);
						// The database is cloned, and the file object that gets written wraps the
						// in-memory copy.
						fImageDatabase = (ImageDatabase) imageDatabase.ImageDatabase.Clone();
						imageDatabase = new ImageDatabaseFile(fImageDatabase);
					}
					else
					{
						imageDatabase = new ImageDatabaseFile(fImageDatabase);
					}
					// Existing entries keep their NameGuid and only get name and size updated; new
					// entries get a fresh Guid whose name is registered in Dictionary, which
					// OnGetItemDescription reads back.
					if(fImageDatabase.ContainsKey(imageName))
					{
						fImageDatabase[imageName].Name = imageData.Name;
						fImageDatabase[imageName].Height = imageData.Height;
						fImageDatabase[imageName].Width = imageData.Width;
					}
					else
					{
						var image = new ImageData(imageData);
						image.NameGuid = Guid.NewGuid();
						Dictionary.AddEntry(image.NameGuid, imageData.Name);
						fImageDatabase.Add(imageName, image);
					}
				}
				else
				{
					if(IO.File.Exists(imageFileDatabasePath))
					{
						imageDatabase = new ImageDatabaseFile();
						// Update(folerPath) is called after reading the stored file, so the loaded
						// database is brought into line with the folder's current contents before
						// the entry is edited.
						imageDatabase.Read(imageFileDatabasePath);
						imageDatabase.Update(folerPath);
					}
					else
					{
						imageDatabase = new ImageDatabaseFile(folerPath);
					}
					imageDatabase.ImageDatabase[imageName].Name = imageData.Name;
					imageDatabase.ImageDatabase[imageName].Height = imageData.Height;
					imageDatabase.ImageDatabase[imageName].Width = imageData.Width;
				}
				// Old file is renamed aside, the new one written, then the backup removed; e.g.
				// "images.dat" becomes "images.old". If Write throws, "images.old" stays on disk
				// and the exception is logged.
				if(IO.File.Exists(imageFileDatabasePath))
				{
					var fileBackupPath = IO.Path.ChangeExtension(imageFileDatabasePath, ".old");
					IO.File.Move(imageFileDatabasePath, fileBackupPath);
					imageDatabase.Write(imageFileDatabasePath);
					IO.File.Delete(fileBackupPath);
				}
				else
				{
					imageDatabase.Write(imageFileDatabasePath);
				}
				if(isMemoryList)
				{
					UpdateListView();
				}
			}
			catch(Exception imageStoreException)
			{
				Logging.Log(this, "OnImageDataChanged", imageStoreException, LoggingType.Error);
			}
		}

		/// <summary>
		/// Applies the given image's height and width to every entry of the folder's database, then
		/// rewrites "images.dat" with the same backup sequence as OnImageDataChanged.
		/// </summary>
		public void OnImageDataAssign(ListView activeListView,
		                              string filePath, ImageData imageData)
		{
			if(imageData == null)
			{
				throw new BaseArgumentNullException("imageData");
			}
			var isMemoryList = activeListView == this;
			if(isMemoryList && fActiveFolder.IsVirtual)
				return;

			var folderPath = IO.Path.GetDirectoryName(filePath);
			if(string.IsNullOrEmpty(folderPath) || !IO.Directory.Exists(folderPath))
			{
				return;
			}

			try
			{
				var imageFileDatabasePath = IO.Path.Combine(folderPath, "images.dat");
				ImageDatabaseFile imageDatabase;
				if(isMemoryList)
				{
					// On first use the folder's database is built and a clone kept in
					// fImageDatabase, while the loop below edits the database of this file object;
					// otherwise the file object wraps fImageDatabase directly.
					if(fImageDatabase == null)
					{
						imageDatabase = new ImageDatabaseFile(folderPath);
						fImageDatabase = (ImageDatabase) imageDatabase.ImageDatabase.Clone();
					}
					else
					{
						imageDatabase = new ImageDatabaseFile(fImageDatabase);
					}
				}
				else
				{
					if(IO.File.Exists(imageFileDatabasePath))
					{
						imageDatabase = new ImageDatabaseFile();
						imageDatabase.Read(imageFileDatabasePath);
						imageDatabase.Update(folderPath);
					}
					else
					{
						imageDatabase = new ImageDatabaseFile(folderPath);
					}
				}
				// The name of each entry is left unchanged; only sizes are overwritten.
				foreach(var imageEntry in imageDatabase.ImageDatabase)
				{
					imageEntry.Value.Height = imageData.Height;
					imageEntry.Value.Width = imageData.Width;
				}
				if(IO.File.Exists(imageFileDatabasePath))
				{
					var fileBackupPath = IO.Path.ChangeExtension(imageFileDatabasePath, ".old");
					IO.File.Move(imageFileDatabasePath, fileBackupPath);
					imageDatabase.Write(imageFileDatabasePath);
					IO.File.Delete(fileBackupPath);
				}
				else
				{
					imageDatabase.Write(imageFileDatabasePath);
				}
				if(isMemoryList)
				{
					UpdateListView();
				}
			}
			catch(Exception imageStoreException)
			{
				Logging.Log(this, "OnImageDataAssign", imageStoreException, LoggingType.Error);
			}
		}

		/// <summary>
		/// Gets the count of items.
		/// </summary>
		/// <returns></returns>
		internal int OnGetItemCount()
		{
			return Items.Count;
		}

		/// <summary>
		/// Gets the item at the specified index.
		/// </summary>
		/// <param name="index"></param>
		/// <returns></returns>
		internal CatalogListViewItem OnGetItem(int index)
		{
			// Out-of-range indices, and items that are not CatalogListViewItem, yield null.
			if(index >= 0 && index < Items.Count)
			{
				return Items[index] as CatalogListViewItem;
			}
			return null;
		}

		internal void OnSetItem(int index, string newText, int newImageIndex)
		{
			// Out-of-range indices are ignored silently.
			if(index >= 0 && index < Items.Count)
			{
				var item = Items[index];
				item.Text = newText;
				item.ImageIndex = newImageIndex;
			}
		}

		/// <summary>
		/// Appends to the large or small thumbnail list and returns the new image's index; with no
		/// list assigned it returns 0 and adds nothing.
		/// </summary>
		internal int OnAddThumbnail(Image image, bool isLargeImage)
		{
			var imageList = isLargeImage ? LargeImageList : SmallImageList;
			if(imageList != null)
			{
				imageList.Images.Add(image);
				return (imageList.Images.Count - 1);
			}
			return 0;
		}

		/// <summary>
		/// itemId must match the database key form, i.e. the lower-cased file name. The text is
		/// looked up by the entry's NameGuid for the default locale first, falling back to the
		/// en-GB culture when that yields null or empty.
		/// </summary>
		internal string OnGetItemDescription(string itemId)
		{
			if(fImageDatabase == null ||
			   !fImageDatabase.ContainsKey(itemId))
			{
				return null;
			}
			var descr = Dictionary.GetEntry(fImageDatabase[itemId].NameGuid);
			if(string.IsNullOrEmpty(descr))
			{
				descr = Dictionary.GetEntry(fImageDatabase[itemId].NameGuid, enUsLocaleId);
			}

			return descr;
		}

		/// <summary>
		/// Called by the BeginInit() and EndInit() member functions to prime a control,
		/// i.e. to set its default attribute values for subsequent attribute changes.
		/// Avoids repeated processing during attribute creation.
		/// </summary>
		public void BeginInit()
		{
			this.fActivated = true;
		}

		/// <summary>
		/// Called by the BeginInit() and EndInit() member functions to prime a control,
		/// </summary>
		public void EndInit()
		{
			// Rebuilds even when AutoUpdate is off, so values set during initialisation take
			// effect once.
			this.fActivated = false;
			this.UpdateListView();
		}

		protected virtual void FireItemDoubleClick(CatalogItemEventArgs e)
		{
			if(this.ItemDoubleClick != null)
			{
				this.ItemDoubleClick(this, e);
			}
		}

		/// <summary>
		/// The args carry the active folder after it has moved, both here and in the Changed event.
		/// </summary>
		protected virtual void FireCurrenPathChanging(CatalogPathEventArgs e)
		{
			if(this.CurrenPathChanging != null)
			{
				this.CurrenPathChanging(this, e);
			}
		}

		protected virtual void FireCurrenPathChanged(CatalogPathEventArgs e)
		{
			if(this.CurrenPathChanged != null)
			{
				this.CurrenPathChanged(this, e);
			}
		}

		protected virtual void FireListViewUpdating(EventArgs e)
		{
			if(this.ListViewUpdating != null)
			{
				this.ListViewUpdating(this, e);
			}
		}

		protected virtual void FireListViewUpdated(EventArgs e)
		{
			if(this.ListViewUpdated != null)
			{
				this.ListViewUpdated(this, e);
			}
		}

		/// <summary>
		/// The thumbnail lists use magenta as transparent colour; the toolbar lists hold four
		/// images each in a fixed order, which DisposeThumbnailLists copies as indices 0–3. All
		/// image lists are owned by components and so are disposed with it.
		/// </summary>
		private void InitializeListView()
		{
			// Listview item sorter
			base.ListViewItemSorter = new CatalogListViewSorter();

			this.fSmallImageList = new ImageList(this.components);
			this.fSmallImageList.ColorDepth = ColorDepth.Depth32Bit;
			this.fSmallImageList.ImageSize = new Size(CatalogListView.SmallImageWidth,
			                                          CatalogListView.SmallImageHeight);
			this.fSmallImageList.TransparentColor = Color.Magenta;
			this.SmallImageList = this.fSmallImageList;

			this.fLargeImageList = new ImageList(this.components);
			this.fLargeImageList.ColorDepth = ColorDepth.Depth32Bit;
			this.fLargeImageList.ImageSize = new Size(CatalogListView.LargeImageWidth,
			                                          CatalogListView.LargeImageHeight);
			this.fLargeImageList.TransparentColor = Color.Magenta;
			this.LargeImageList = this.fLargeImageList;

			this.fToolbarSmallImageList = new ImageList(this.components);
			this.fToolbarSmallImageList.ColorDepth = ColorDepth.Depth32Bit;
			this.fToolbarSmallImageList.ImageSize = new Size(24, 24);
			this.fToolbarSmallImageList.TransparentColor = Color.Transparent;
			// Index 1 of this list is the image the one-level-up item uses (ImageIndex = 1 in
			// UpdateListView).
			this.fToolbarSmallImageList.Images.Add(ResourceHelper.LoadBitmap("imgFolder24x24"));
			this.fToolbarSmallImageList.Images.Add(ResourceHelper.LoadBitmap("imgDirUp24x24"));
			this.fToolbarSmallImageList.Images.Add(ResourceHelper.LoadBitmap("imgAnyDoc24x24"));
			this.fToolbarSmallImageList.Images.Add(ResourceHelper.LoadBitmap("imgOwnDoc24x24"));

			this.fToolbarLargeImageList = new ImageList(this.components);
			this.fToolbarLargeImageList.ColorDepth = ColorDepth.Depth32Bit;
			this.fToolbarLargeImageList.ImageSize = new Size(48, 48);
			this.fToolbarLargeImageList.TransparentColor = Color.Transparent;
			this.fToolbarLargeImageList.Images.Add(ResourceHelper.LoadBitmap("imgFolder48x48"));
			this.fToolbarLargeImageList.Images.Add(ResourceHelper.LoadBitmap("imgDirUp48x48"));
			this.fToolbarLargeImageList.Images.Add(ResourceHelper.LoadBitmap("imgAnyDoc48x48"));
			this.fToolbarLargeImageList.Images.Add(ResourceHelper.LoadBitmap("imgOwnDoc48x48"));

			this.fToolbarStateImageList = new ImageList(this.components);
			this.fToolbarStateImageList.ColorDepth = ColorDepth.Depth32Bit;
			this.fToolbarStateImageList.ImageSize = new Size(48, 48);
			this.fToolbarStateImageList.TransparentColor = Color.Transparent;
			this.fToolbarStateImageList.Images.Add(ResourceHelper.LoadBitmap("imgFolder32"));

			// Create thumbnail cache
			this.catalogImageCache = null;

			// Create viewer
			this.fTempImageList = new CyImageObserver(this);
		}

		/// <summary>
		/// Dispose-Funktion
		/// </summary>
		private void DisposeImageLists()
		{
			// Called from Dispose(true) before components is disposed; thumbnails go first, then
			// the toolbar images, the thumbnail cache and the observer.
			this.DisposeThumbnailLists(false);
			for(var l = 0; l < this.fToolbarSmallImageList.Images.Count; ++l)
			{
				this.fToolbarSmallImageList.Images[l].Dispose();
			}
			this.fToolbarSmallImageList.Images.Clear();
			for(var l = 0; l < this.fToolbarLargeImageList.Images.Count; ++l)
			{
				this.fToolbarLargeImageList.Images[l].Dispose();
			}
			this.fToolbarLargeImageList.Images.Clear();
			for(var l = 0; l < this.fToolbarStateImageList.Images.Count; ++l)
			{
				this.fToolbarStateImageList.Images[l].Dispose();
			}
			this.fToolbarStateImageList.Images.Clear();
			if(this.catalogImageCache != null)
			{
				this.catalogImageCache.Dispose();
				this.catalogImageCache = null;
			}
			if(this.fTempImageList != null)
			{
				this.fTempImageList.Dispose();
				this.fTempImageList = null;
			}
		}

		/// <summary>
		/// Empties both thumbnail lists. With keepDefaults, the four toolbar images are re-added
		/// only to the list used by the current view: the small list for List/Details, the large
		/// list otherwise.
		/// </summary>
		private void DisposeThumbnailLists(bool keepDefaults)
		{
			for(var l = CatalogListView.DefaultItemOffset; l < this.fLargeImageList.Images.Count; ++l)
			{
				this.fLargeImageList.Images[l].Dispose();
			}
			this.fLargeImageList.Images.Clear();
			for(var l = CatalogListView.DefaultItemOffset; l < this.fSmallImageList.Images.Count; ++l)
			{
				this.fSmallImageList.Images[l].Dispose();
			}
			this.fSmallImageList.Images.Clear();
			if(keepDefaults)
			{
				if(this.View == View.List || this.View == View.Details)
				{
					this.fSmallImageList.Images.Add(this.fToolbarSmallImageList.Images[0]);
					this.fSmallImageList.Images.Add(this.fToolbarSmallImageList.Images[1]);
					this.fSmallImageList.Images.Add(this.fToolbarSmallImageList.Images[2]);
					this.fSmallImageList.Images.Add(this.fToolbarSmallImageList.Images[3]);
				}
				else
				{
					this.fLargeImageList.Images.Add(this.fToolbarLargeImageList.Images[0]);
					this.fLargeImageList.Images.Add(this.fToolbarLargeImageList.Images[1]);
					this.fLargeImageList.Images.Add(this.fToolbarLargeImageList.Images[2]);
					this.fLargeImageList.Images.Add(this.fToolbarLargeImageList.Images[3]);
				}
			}
		}

		/// <summary>
		/// Rebuilds the list from the active folder. Non-virtual folders with an empty or missing
		/// path return before any event fires. forceReload clears items and thumbnails; the public
		/// overload always passes true.
		/// </summary>
		private void UpdateListView(bool forceReload)
		{
			if(!fActiveFolder.IsVirtual && string.IsNullOrEmpty(fActiveFolder.Path))
			{
				return;
			}
			if(!fActiveFolder.IsVirtual && !IO.Directory.Exists(fActiveFolder.Path))
			{
				return;
			}

			Cursor.Current = Cursors.WaitCursor;

			FireListViewUpdating(new EventArgs());

			// Image-Loader init.
			fTempImageList.InitializeBeforeRebuildListView();

			// Remove all items - do not remove, if the request is only refresh/update
			if(forceReload)
			{
				// Clearing items before thumbnails keeps no item pointing at a disposed image; the
				// default images are re-added so index 1 is ready for the one-level-up item.
				Items.Clear();
				// Clear all images
				DisposeThumbnailLists(true);
			}

			var shellDirs = new ArrayList();
			var shellFiles = new ArrayList();

			BeginUpdate();

			// Read current image database
			if(fImageDatabase != null)
			{
				// The previous database is cleaned up and dropped first, so a missing or
				// unreadable "images.dat" leaves fImageDatabase null for this folder.
				fImageDatabase.CleanUp();
				fImageDatabase = null;
			}
			if(!fActiveFolder.IsVirtual)
			{
				var imageFilePath = IO.Path.Combine(fActiveFolder.Path, "images.dat");
				if(IO.File.Exists(imageFilePath))
				{
					using(var imageDatabase = new ImageDatabaseFile())
					{
						if(imageDatabase.Read(imageFilePath))
						{
							// The clone outlives the file object, which the using block disposes.
							fImageDatabase = (ImageDatabase) imageDatabase.ImageDatabase.Clone();
						}
					}
				}
			}

			// Create 'One level up'-Item
			if(!IsRoot)
			{
				var item = new CatalogListViewItem();
				item.ImageIndex = 1;
				Items.Add(item);
			}

			// Read new directory structure
			var shell = new Shell32.ShellClass();
			Folder namespaceFolder;
			if(fActiveFolder.IsVirtual)
			{
				namespaceFolder = shell.NameSpace(fActiveFolder.SpecialFolderType);
			}
			else
			{
				namespaceFolder = shell.NameSpace(fActiveFolder.Path);
			}

			foreach(FolderItem item in namespaceFolder.Items())
			{
				// File-system folders are kept only when IsBrowsable is false; files must pass the
				// extension filters. Non-file-system folders are kept only when their name is one
				// of FileSystemFolder.specialFolderNames.
				if(item.IsFileSystem)
				{
					if(item.IsFolder)
					{
						if(!item.IsBrowsable)
						{
							shellDirs.Add(item);
						}
					}
					else
					{
						if(IsFileTypeVisible(item.Path))
						{
							shellFiles.Add(item);
						}
					}
				}
				else if(item.IsFolder &&
				        FileSystemFolder.specialFolderNames.ContainsValue(item.Name))
				{
					shellDirs.Add(item);
				}
			}

			// Folders are added before files and skipped when GlobalConfig excludes their path;
			// Sort then orders everything through the CatalogListViewSorter installed in
			// InitializeListView.
			foreach(var item in shellDirs)
			{
				var file = item as FolderItem;
				if(file != null &&
				   !GlobalConfig.PathIsExcluded(file.Path))
				{
					Items.Add(new CatalogListViewItem(file));
				}
			}
			foreach(var item in shellFiles)
			{
				var file = item as FolderItem;
				if(file != null &&
				   (this.DisplayFilter == null ||
				    this.DisplayFilter.IsVisibile(file.Path)))
				{
					var lvItem = new CatalogListViewItem(file);
					Items.Add(lvItem);
				}
			}
			Sort();
			EndUpdate();

			FireListViewUpdated(new EventArgs());

			Cursor.Current = Cursors.Default;

			// The observer is restarted only after EndUpdate and the Updated event.
			fTempImageList.StartAfterRebuildListView();
		}

		/// <summary>
		/// Filter list first, then the single filter, else everything is visible. Example: with a
		/// filter list lacking ".txt", "a.txt" is hidden even if Filter includes ".txt".
		/// </summary>
		private bool IsFileTypeVisible(string fileName)
		{
			if(fCurrentFilterList != null)
			{
				if(fCurrentFilterList.IncludesExtension(IO.Path.GetExtension(fileName)))
				{
					return true;
				}
			}
			else if(fCurrentFilter != null)
			{
				if(fCurrentFilter.IncludesExtension(IO.Path.GetExtension(fileName)))
				{
					return true;
				}
			}
			else
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Case-insensitive match on the item's file name, skipping the one-level-up entry; the
		/// first match is selected and scrolled into view.
		/// </summary>
		private bool SelectByFileName(string fileName)
		{
			foreach(CatalogListViewItem item in Items)
			{
				if(item.IsDirUp == false && String.Compare(item.FileName, fileName, true) == 0)
				{
					item.Selected = true;
					base.EnsureVisible(item.Index);
					return true;
				}
			}
			return false;
		}

		private void CatalogListview_KeyUp(object sender, KeyEventArgs e)
		{
			// Return is treated exactly like a double-click on the current selection.
			if(e.KeyCode == Keys.Return)
			{
				CatalogListview_DoubleClick(this, e);
				e.Handled = true;
			}
		}

		private void CatalogListview_DoubleClick(object sender, EventArgs e)
		{
			if(base.SelectedItems.Count == 0)
			{
				return;
			}

			// Only the first selected item counts. Working on a clone keeps it usable after the
			// rebuild below clears Items.
			var item = (CatalogListViewItem) base.SelectedItems[0].Clone();
			if(item.IsDir)
			{
				string previousPath = null;
				// Going up remembers the old path so it can be reselected; entering a folder moves
				// into the item's shell folder. Either way the rebuild ignores AutoUpdate.
				if(item.IsDirUp)
				{
					previousPath = fActiveFolder.Path;
					fActiveFolder.MoveUpwards();
				}
				else
				{
					fActiveFolder.MoveInside(item.ShellFolderItem);
				}
				var args = new CatalogPathEventArgs(fActiveFolder);
				FireCurrenPathChanging(args);
				UpdateListView();
				FireCurrenPathChanged(args);
				if(!string.IsNullOrEmpty(previousPath))
				{
					SelectItem(previousPath);
				}
			}
			// Raised for folders as well as files, after any navigation has completed.
			FireItemDoubleClick(new CatalogItemEventArgs(item));
		}

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new Container();
			this.SuspendLayout();

			this.Sorting = SortOrder.Ascending;
			this.DoubleClick += CatalogListview_DoubleClick;
			this.KeyUp += CatalogListview_KeyUp;
			this.ResumeLayout(false);
		}

		#endregion
	}

	/// <summary>
	/// Event data for ItemDoubleClick; the parameterless constructor leaves Item null.
	/// </summary>
	public class CatalogItemEventArgs : EventArgs
	{
		// instance variables
		private CatalogListViewItem _item;

		public CatalogItemEventArgs()
		{
			_item = null;
		}

		public CatalogItemEventArgs(CatalogListViewItem item)
		{
			_item = item;
		}

		public CatalogListViewItem Item
		{
			get
			{
				return _item;
			}
		}
	}

	/// <summary>
	/// Event data for the path events; Folder is whatever object was passed in, and stays null with
	/// the parameterless constructor.
	/// </summary>
	public class CatalogPathEventArgs : EventArgs
	{
		private FileSystemFolder fFolder;

		public CatalogPathEventArgs()
		{
		}

		public CatalogPathEventArgs(FileSystemFolder folder)
		{
			fFolder = folder;
		}

		public FileSystemFolder Folder
		{
			get
			{
				return this.fFolder;
			}
		}
	}
}
