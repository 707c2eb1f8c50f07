using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Represents a <see cref="ListView"/> class in <see cref="View.List"/> and <see cref="View.LargeIcon"/> mode.
	/// Is currently "sorting from top" in windows forms but not in wpf.
	/// </summary>
	[ToolboxItem( true )]
	public class StructuredListView : ListView, ISupportInitialize
	{
		#region Members

		private bool								m_isInitializing			= false;
        private bool autoUpdate = true;

		private StructuredListViewItem				m_CurrentPath;
		private StructuredListViewItem				m_RootItem;

		private CyImageObserver						m_CyImageObserver			= null;
		private ImageList							m_SmallImages				= null;
		private ImageList							m_LargeImages				= null;
		private ImageList							m_PreImageListSmall			= null;
		private ImageList							m_PreImageListLarge			= null;
		private ImageList							m_ImageCollection			= null;


		private System.ComponentModel.Container components	= null;
		
		public const int SmallImageWidth			= 24;
		public const int SmallImageHeight			= 24;
		public const int LargeImageWidth			= 48;
		public const int LargeImageHeight			= 48;

		private const int							BaseIconCount				= 3;

		private const int							LVM_SETEXTENDEDLISTVIEWSTYLE	= 0x1036;
		private const int							LVM_GETEXTENDEDLISTVIEWSTYLE	= 0x1037;
		private const int							LVS_EX_DOUBLEBUFFER			= 0x10000;
		
		#endregion
		#region Constructor/ Destructor

		public StructuredListView()
			:	this( null )
		{
		}

		public StructuredListView( IContainer container )
		{
			// Painting is buffered and background erasing is filtered in WndProc to reduce
			// flicker on rebuild.
			SetStyle( ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true );
			SetStyle( ControlStyles.EnableNotifyMessage, true );

			if ( container != null )
			{
				container.Add( this );
			}

			InitializeComponent();
			InitializeControl();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing )
			{
				DisposeControlObjects();

				if ( components != null )
				{
					components.Dispose();
				}
			}

			base.Dispose( disposing );
		}

		#endregion

		#region Overridden Methods

		/// <summary>
		/// see <see cref="System.Windows.Forms.Control.NotifyMessage(Message)"/>.
		/// </summary>
		protected override void OnNotifyMessage(Message m)
		{
			// Notification only; WM_ERASEBKGND messages are filtered out in WndProc
			if (m.Msg != 0x14)
			{
				base.OnNotifyMessage(m);
			}
		}

		/// <summary>
		/// see <see cref="System.Windows.Forms.Control.WndProc(ref Message)"/>.
		/// </summary>
		protected override void WndProc( ref Message m )
		{
			// Filter out the WM_ERASEBKGND messages
			if ( m.Msg == 0x14 )
			{
				return;
			}

			base.WndProc( ref m );
		}

		#endregion

		#region Events

		/// <summary>Occurs when an <see cref="StructuredListViewItem">item</see> is double clicked.</summary>
		[Category( "StructuredListView" )]
		[Description("Occurs when an item is double clicked.")]
		public event StructuredItemEventHandler			ItemDoubleClick;
		/// <summary>Occurs when the <see cref="CurrentPath"/> is going to change.</summary>
		[Category("StructuredListView")]
		[Description("Occurs when the current item is going to change.")]
		public event StructuredItemEventHandler			CurrentItemChanging;
		/// <summary>Occurs when the <see cref="CurrentPath"/> has changed.</summary>
		[Category("StructuredListView")]
		[Description("Occurs when the current item has changed.")]
		public event StructuredItemEventHandler			CurrentItemChanged;
		/// <summary>Occurs when the list view starts being rebuild/updated.</summary>
		[Category("StructuredListView")]
		[Description("Occurs when the list view starts being rebuild/updated.")]
		public event EventHandler						ListViewUpdating;
		/// <summary>Occurs when the list view has been rebuild/updated.</summary>
		[Category("StructuredListView")]
		[Description("Occurs when the list view has been rebuild/updated.")]
		public event EventHandler						ListViewUpdated;

		#endregion
		#region Event Callbacks

		#region m_listview_Event Callbacks

		private void m_listView_DoubleClick( object sender, EventArgs e )
		{
			this.OnListViewItemActivated();
		}

		private void m_listView_KeyUp( object sender, KeyEventArgs e )
		{
			if ( e.KeyCode == Keys.Return )
			{
				this.OnListViewItemActivated();
				e.Handled						= true;
			}
		}

		#endregion

		#endregion
		#region Properties
		
		/// <summary>
		/// Gets or sets the current path.
		/// </summary>
		[Browsable( false )]
		public virtual StructuredListViewItem CurrentPath
		{
			get
			{
				return this.m_CurrentPath;
			}
			set
			{
				// Reference comparison; assigning the same item does no rebuild and raises no
				// events.
				if ( this.m_CurrentPath == value )
				{
					return;
				}

				this.m_CurrentPath				= value;

				// During BeginInit/EndInit only the field changes; EndInit rebuilds once.
				if ( !this.m_isInitializing )
				{
					// The same args object is passed to both the changing and the changed event.
					StructuredItemEventArgs args	= new StructuredItemEventArgs( this.m_CurrentPath );
					this.FireCurrentItemChanging( args );

					if ( this.autoUpdate )
					{
						this.UpdateListView();
					}

					this.FireCurrentItemChanged( args );
				}
			}
		}

		/// <summary>
		/// Gets or sets the root item.
		/// </summary>
		/// <remarks>This is used to reset the bound data source of this <see cref="StructuredListView"/>.</remarks>
		[Browsable( false )]
		public virtual StructuredListViewItem RootItem
		{
			get
			{
				return this.m_RootItem;
			}
			set
			{
				if ( this.m_RootItem == value )
				{
					return;
				}

				this.m_RootItem					= value;

				if ( !this.m_isInitializing && this.AutoUpdate )
				{
					this.UpdateListView();
				}
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance is pointing to the root path.
		/// </summary>
		[Browsable( false )]
		public bool IsRoot
		{
			get
			{
				return this.m_CurrentPath == this.m_RootItem;
			}
		}

		/// <summary>
		/// Gets or sets the view type of this <see cref="StructuredListView"/>.
		/// </summary>
		/// <example>
		/// load file item in combination with preview or proposed<br/>
		/// load mesh in combination with preview or proposed<br/>
		/// save mesh<br/>
		/// load/save cygx<br/>
		/// load/save docx<br/>
		/// load/save dfdx<br/>
		/// open/save AbaqusInput file<br/>
		/// open MatLabModel file<br/>
		/// select picture<br/>
		/// </example>
		[Browsable( true )]
		[Category( "Behaviour" )]
		[Description( "The view type of this ListView." )]
		public StructuredViewType ViewType
		{
			get
			{
				return ( View == View.List ) ? StructuredViewType.SmallItems : StructuredViewType.LargeItems;
			}
			set
			{
				// Works only because StructuredViewType values equal the matching View values as
				// integers.
				if ( View == ( (View)( (int)value ) ) )
				{
					return;
				}

				// List mode uses the small image list and LargeIcon mode the large one;
				// UpdateImageLists loads base icons into the list that matches View.
				if ( value == StructuredViewType.SmallItems )
				{
					View						= View.List;
					Alignment					= ListViewAlignment.Left;
				}
				else
				{
					View						= View.LargeIcon;
					Alignment					= ListViewAlignment.Top;
				}

				if ( !this.m_isInitializing && this.AutoUpdate )
				{
					this.UpdateListView();
				}
			}
		}

        [Browsable(false)]
        public bool AutoUpdate
        {
            get { return this.autoUpdate; }
            set
            {
                if (this.autoUpdate != value)
                {
                    this.autoUpdate = value;
                }
            }
        }

		/// <summary>
		/// Gets the image list holding the small directory image.
		/// </summary>
		internal ImageList ImageCollection
		{
			get{ return this.m_ImageCollection; }
		}

		#endregion

		#region Methods

		#region public Methods

		/// <summary>
		/// Enables the native double buffering of the list view.
		/// </summary>
		public void EnableDoubleBuffering()
		{
			// Set the value of the double-buffering style bit to true.
			int flags									= Torvolio.PrilaZo.Win32.User32Api.SendMessage( this.Handle, LVM_GETEXTENDEDLISTVIEWSTYLE, 0, 0 );
			// Reads the current extended style first so that setting double buffering keeps the
			// other flags.
			flags										|= LVS_EX_DOUBLEBUFFER;
			Torvolio.PrilaZo.Win32.User32Api.SendMessage( this.Handle, LVM_SETEXTENDEDLISTVIEWSTYLE, 0, flags );
		}

		/// <summary>
		/// Goes to the directory above.
		/// </summary>
		public void InvokeDirUp()
		{
			StructuredListViewItem itemToSelect;

            // The folder being left is remembered so that it can be highlighted after moving up.
            itemToSelect                    = this.m_CurrentPath;
			if ( ( this.m_CurrentPath != null ) && ( this.m_CurrentPath.Parent != null ) )
			{
				// Sets the field directly to skip the CurrentPath setter; events and rebuild
				// follow explicitly, even when already at the root.
				this.m_CurrentPath			= this.m_CurrentPath.Parent;
			}

			StructuredItemEventArgs args	= new StructuredItemEventArgs( this.m_CurrentPath );
			this.FireCurrentItemChanging( args );

			this.UpdateListView();

			this.FireCurrentItemChanged( args );

			if ( itemToSelect != null )
			{
				this.SelectItem( itemToSelect );
			}
		}

		/// <summary>
		/// Chooses the <see cref="StructuredListViewItem">item</see> given.
		/// </summary>
		/// <param name="itemToSelect"></param>
		/// <returns>true if the item was found otherwise false.</returns>
		public bool SelectItem( StructuredListViewItem itemToSelect )
		{
			return SelectListViewItem( itemToSelect );
		}

		/// <summary>
		/// Updates the details of the <see cref="CurrentPath">current chosen path</see>.
		/// </summary>
		public void UpdateListView()
		{
			UpdateSelectedListViewItemDetails();
		}

		#endregion
		#region internal Methods

		internal int GetItemCount()
		{
			return Items.Count;
		}

		internal StructuredListViewItem GetItemByIndex( int index )
		{
			if ( ( index < 0 ) || ( index >= Items.Count ) )
			{
				return null;
			}

			return Items[ index ] as StructuredListViewItem;
		}

		internal void SetItemByIndex( int index, string text, int imageIndex )
		{
			if ( ( index < 0 ) || ( index >= Items.Count ) )
			{
				return;
			}

			ListViewItem item						= Items[ index ];
			item.Text								= text;
			item.ImageIndex							= imageIndex;
		}

		internal int AddImageToCollection( Image image, bool addLarge )
		{
			// The returned index is valid only until the next rebuild, which clears both image
			// lists.
			ImageList imageList						= addLarge ? LargeImageList : SmallImageList;
			imageList.Images.Add( image );
			return imageList.Images.Count - 1;
		}

		#endregion
		#region private Methods

		private void InitializeControl()
		{
			// Folders (items with children) sort before documents, then by text.
			ListViewItemSorter						= new StructuredListViewSorter();

			m_SmallImages							= new ImageList( this.components );
			{
				m_SmallImages.ColorDepth			= ColorDepth.Depth32Bit;
				m_SmallImages.ImageSize				= new Size( SmallImageWidth, SmallImageHeight );
				m_SmallImages.TransparentColor		= Color.Magenta;
			}
			SmallImageList							= m_SmallImages;

			m_LargeImages							= new ImageList( this.components );
			{
				m_LargeImages.ColorDepth			= ColorDepth.Depth32Bit;
				m_LargeImages.ImageSize				= new Size( LargeImageWidth, LargeImageHeight );
				m_LargeImages.TransparentColor		= Color.Magenta;
			}
			LargeImageList							= m_LargeImages;

			m_PreImageListSmall						= new ImageList( this.components );
			{
				m_PreImageListSmall.ColorDepth		= ColorDepth.Depth32Bit;
				m_PreImageListSmall.ImageSize		= new Size( SmallImageWidth, SmallImageHeight );
				m_PreImageListSmall.TransparentColor = Color.Magenta;
				m_PreImageListSmall.Images.Add( ResourceHelper.LoadBitmap( "imgFolder24x24" ) );
				m_PreImageListSmall.Images.Add( ResourceHelper.LoadBitmap( "imgDirUp24x24" ) );
				m_PreImageListSmall.Images.Add( ResourceHelper.LoadBitmap( "imgAnyDoc24x24" ) );
				m_PreImageListSmall.Images.Add( ResourceHelper.LoadBitmap( "imgOwnDoc24x24" ) );
			}

			m_PreImageListLarge						= new ImageList( this.components );
			{
				m_PreImageListLarge.ColorDepth		= ColorDepth.Depth32Bit;
				m_PreImageListLarge.ImageSize		= new Size( LargeImageWidth, LargeImageHeight );
				m_PreImageListLarge.TransparentColor = Color.Magenta;
				m_PreImageListLarge.Images.Add( ResourceHelper.LoadBitmap( "imgFolder48x48" ) );
				m_PreImageListLarge.Images.Add( ResourceHelper.LoadBitmap( "imgDirUp48x48" ) );
				m_PreImageListLarge.Images.Add( ResourceHelper.LoadBitmap( "imgAnyDoc48x48" ) );
				m_PreImageListLarge.Images.Add( ResourceHelper.LoadBitmap( "imgOwnDoc48x48" ) );
			}

			//	directory image
			m_ImageCollection						= new ImageList( this.components );
			{
				m_ImageCollection.ColorDepth		= ColorDepth.Depth32Bit;
				m_ImageCollection.ImageSize			= new Size( 16, 16 );
				m_ImageCollection.TransparentColor	= Color.Magenta;
				m_ImageCollection.Images.Add( ResourceHelper.LoadBitmap( "imgFolder16x16" ) );
			}

			// The observer is told before and after each rebuild in
			// UpdateSelectedListViewItemDetails.
			m_CyImageObserver						= new CyImageObserver( this );
		}

		private void DisposeControlObjects()
		{
			// Clears the visible image lists before the source images are disposed below.
			UpdateImageLists( false );

			for ( int i=0; i<this.m_PreImageListSmall.Images.Count; i++ )
			{
				m_PreImageListSmall.Images[ i ].Dispose();
			}

			m_PreImageListSmall.Images.Clear();

			for ( int i=0; i<this.m_PreImageListLarge.Images.Count; i++ )
			{
				m_PreImageListLarge.Images[ i ].Dispose();
			}

			m_PreImageListLarge.Images.Clear();

			for ( int i=0; i<this.m_ImageCollection.Images.Count; i++ )
			{
				m_ImageCollection.Images[ i ].Dispose();
			}

			m_ImageCollection.Images.Clear();

			if ( m_CyImageObserver != null )
			{
				m_CyImageObserver.Dispose();
				m_CyImageObserver					= null;
			}
		}

		private void UpdateImageLists(bool setBaseImageList)
		{
			//	unload previous plus base images
			for ( int i=StructuredListView.BaseIconCount; i<m_LargeImages.Images.Count; i++ )
			{
				m_LargeImages.Images[ i ].Dispose();
			}

			m_LargeImages.Images.Clear();

			for ( int i=StructuredListView.BaseIconCount; i<m_SmallImages.Images.Count; i++ )
			{
				m_SmallImages.Images[ i ].Dispose();
			}

			m_SmallImages.Images.Clear();

			if ( setBaseImageList )
			{
				//	add base images
				if ( View == View.List )
				{
					// The four base images go in a fixed order; items refer to them by index 0 to
					// 3.
					m_SmallImages.Images.Add( m_PreImageListSmall.Images[ 0 ] );
					m_SmallImages.Images.Add( m_PreImageListSmall.Images[ 1 ] );
					m_SmallImages.Images.Add( m_PreImageListSmall.Images[ 2 ] );
					m_SmallImages.Images.Add( m_PreImageListSmall.Images[ 3 ] );
				}
				else
				{
					m_LargeImages.Images.Add( m_PreImageListLarge.Images[ 0 ] );
					m_LargeImages.Images.Add( m_PreImageListLarge.Images[ 1 ] );
					m_LargeImages.Images.Add( m_PreImageListLarge.Images[ 2 ] );
					m_LargeImages.Images.Add( m_PreImageListLarge.Images[ 3 ] );
				}
			}
		}

		private void UpdateSelectedListViewItemDetails()
		{
			// With no root nothing happens, not even ListViewUpdating.
			if ( this.m_RootItem == null )
			{
				return;
			}

			//
			//	check if current item path is set;
			//	use the root item path if no selection was made
			//
			if ( this.m_CurrentPath == null )
			{
				// A null current path falls back to the root, so the first rebuild shows the top
				// level.
				this.m_CurrentPath					= this.m_RootItem;
			}

			//
			//	clear the list view
			//
			Cursor.Current							= Cursors.WaitCursor;

			this.FireListViewUpdating( new EventArgs() );

			// Must run before Clear so the observer stops work on items that are about to be
			// removed.
			m_CyImageObserver.InitializeBeforeRebuildListView();

			this.Clear();

			// Image lists are reset after Clear so no shown item points at a removed image.
			UpdateImageLists( true );

			//
			//	and add the sub directories and documents of the current directory
			//
			BeginUpdate();

			foreach ( StructuredListViewItem item in this.m_CurrentPath.Children )
			{
				// Clones are added because a ListViewItem can belong to only one list at a time;
				// the clone shares the source item's children.
				this.Items.Add( item.CreateListViewItem() );
			}

			Sort();

			EndUpdate();

			this.FireListViewUpdated( new EventArgs() );

			Cursor.Current							= Cursors.Default;

			m_CyImageObserver.StartAfterRebuildListView();
		}

		private bool SelectListViewItem( StructuredListViewItem itemToSelect )
		{
			foreach ( StructuredListViewItem itemLoop in Items )
			{
				// Items match by reference or by shared item data; level up items are never selected.
				if ( !itemLoop.IsLevelUp && ( ( itemToSelect == itemLoop ) ||
					( ( itemToSelect != null ) && ( itemToSelect.ItemData != null ) && ( itemToSelect.ItemData == itemLoop.ItemData ) ) ) )
				{
					itemLoop.Selected				= true;
					EnsureVisible( itemLoop.Index );
					return true;
				}
			}

			return false;
		}

		private void OnListViewItemActivated()
		{
			if ( SelectedItems.Count == 0 )
			{
				return;
			}

			StructuredListViewItem item				= SelectedItems[ 0 ] as StructuredListViewItem;
			if ( item == null )
			{
				return;
			}

			// Works on a clone; newItem shares the children list with the clicked item.
			StructuredListViewItem newItem			= item.CreateListViewItem();
			StructuredListViewItem itemToSelect		= null;

			// Leaf items do not navigate but still raise ItemDoubleClick below.
			if ( newItem.IsLevelUp || newItem.HasChildren )
			{
				if ( newItem.IsLevelUp )
				{
					itemToSelect					= m_CurrentPath;

					if ( ( m_CurrentPath != null ) && ( m_CurrentPath.Parent != null ) )
					{
						m_CurrentPath				= m_CurrentPath.Parent;
					}
				}
				else
				{
					// CurrentPath becomes the clone, not the item from the tree; IsRoot then
					// compares it to the root by reference.
					m_CurrentPath					= newItem;
				}

				StructuredItemEventArgs args		= new StructuredItemEventArgs( m_CurrentPath );
				this.FireCurrentItemChanging( args );
				this.UpdateListView();
				this.FireCurrentItemChanged( args );

				if ( itemToSelect != null )
				{
					this.SelectItem( itemToSelect );
				}
			}

			this.FireItemDoubleClick( new StructuredItemEventArgs( newItem ) );
		}

		#endregion

		#region protected Methods

		/// <summary>
		/// Called when <see cref="ItemDoubleClick"/> event occurs.
		/// </summary>
		protected virtual void FireItemDoubleClick( StructuredItemEventArgs e )
		{
			if ( this.ItemDoubleClick != null )
			{
				ItemDoubleClick( this, e );
			}
		}

		/// <summary>
		/// Called when <see cref="CurrentItemChanging"/> event occurs.
		/// </summary>
		protected virtual void FireCurrentItemChanging( StructuredItemEventArgs e )
		{
			if ( this.CurrentItemChanging != null )
			{
				CurrentItemChanging( this, e );
			}
		}

		/// <summary>
		/// Called when <see cref="CurrentItemChanged"/> event occurs.
		/// </summary>
		protected virtual void FireCurrentItemChanged( StructuredItemEventArgs e )
		{
			if ( this.CurrentItemChanged != null )
			{
				CurrentItemChanged( this, e );
			}
		}

		/// <summary>
		/// Called when <see cref="ListViewUpdating"/> event occurs.
		/// </summary>
		protected virtual void FireListViewUpdating( EventArgs e )
		{
			if ( this.ListViewUpdating != null )
			{
				ListViewUpdating( this, e );
			}
		}

		/// <summary>
		/// Called when <see cref="ListViewUpdated"/> event occurs.
		/// </summary>
		protected virtual void FireListViewUpdated( EventArgs e )
		{
			if ( this.ListViewUpdated != null )
			{
				ListViewUpdated( this, e );
			}
		}

		#endregion

		#endregion

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.SuspendLayout();
			// 
			// StructuredListView
			// 
			this.Sorting = System.Windows.Forms.SortOrder.Ascending;
			
			this.DoubleClick += new System.EventHandler( this.m_listView_DoubleClick );
			this.KeyUp += new System.Windows.Forms.KeyEventHandler( this.m_listView_KeyUp );
			this.ResumeLayout(false);
		}

		#region ISupportInitialize Members

		/// <summary>
		/// <see cref="ISupportInitialize.BeginInit"/>.
		/// </summary>
		public void BeginInit()
		{
			this.m_isInitializing					= true;
		}

		/// <summary>
		/// <see cref="ISupportInitialize.EndInit"/>.
		/// </summary>
		public void EndInit()
		{
			// Rebuilds once after init even if no property changed.
			this.m_isInitializing					= false;
			this.UpdateListView();
		}

		#endregion
	}

	#region StructuredItemEventArgs

	public class StructuredItemEventArgs : EventArgs
	{
		private StructuredListViewItem					m_Item;

		public StructuredItemEventArgs()
			:	base()
		{
			this.m_Item								= null;
		}

		public StructuredItemEventArgs( StructuredListViewItem item )
			:	base()
		{
			this.m_Item								= item;
		}

		#region Properties

		/// <summary>
		/// Gets the <see cref="StructuredListViewItem"/> the event is raised for.
		/// </summary>
		/// <example>
		/// module on double click usually expects an item as argument.<br/>
		/// </example>
		public StructuredListViewItem			Item
		{
			get{ return this.m_Item; }
		}

		#endregion
	}

	#endregion

	#region StructuredListViewItem

	/// <summary>
	/// Represents a multi-level tree structured item for a <see cref="ListViewItem"/>.
	/// </summary>
	public class StructuredListViewItem : ListViewItem
	{
		#region Members

        private object itemData;
        private StructuredListViewItem parent;
		private StructuredListViewItemList children;
		private string previewFile;
		private Image previewImage					= null;
		private string previewName					= string.Empty;
		private string previewDescription			= string.Empty;
		private Torvolio.PrilaZo.IO.ILoaderPreviewProvider previewProvider					= null;

		public const string LevelUpText				= "..";

		#endregion
		#region Constructor/ Destructor

		/// <summary>
		/// Standard constructor.
		/// </summary>
		public StructuredListViewItem()
		{
			this.itemData								= null;
			this.parent									= null;
			this.children								= new StructuredListViewItemList();
		}

		/// <summary>
		/// Constructor for the displaying a <see cref="LevelUpText"/> item.
		/// </summary>
		/// <param name="parentListItem"></param>
		public StructuredListViewItem( StructuredListViewItem parentListItem )
		{
			// IsLevelUp is decided by this text alone, so a data item whose ToString returns ".."
			// counts as level up too.
			this.Text									= LevelUpText;

			this.itemData								= null;
			this.parent									= parentListItem;
			this.children								= null;
		}

		/// <summary>
		/// Constructor for the displaying a <see cref="StructuredListViewItem"/>.
		/// </summary>
		/// <param name="data"></param>
		/// <param name="isLeaf"></param>
		public StructuredListViewItem( object data, bool isLeaf )
		{
			if ( data == null )
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException( "data" );
			}

			this.Text									= data.ToString();

			this.itemData								= data;
			this.parent									= null;
			// A leaf has a null children list; HasChildren and the finders allow for null.
			this.children								= isLeaf ? null : new StructuredListViewItemList();
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets the item data of this <see cref="StructuredListViewItem"/>. Usually a <see cref="UniqueObject{T}"/> or
		/// null for a <see cref="LevelUpText"/> item.
		/// </summary>
		public object ItemData
		{
			get{ return this.itemData; }
		}

		/// <summary>
		/// Gets the <see cref="StructuredListViewItemList"/> of this <see cref="StructuredListViewItem"/>.
		/// </summary>
		public StructuredListViewItemList Children
		{
			get{ return this.children; }
		}

		/// <summary>
		/// Gets a value indicating whether this item is a root item of a <see cref="StructuredListView"/>.
		/// </summary>
		public bool IsRoot
		{
			get{ return this.parent == null; }
		}

		/// <summary>
		/// Gets a value indicating whether this item has any children.
		/// </summary>
		public bool HasChildren
		{
			// An empty non-leaf item counts as having no children, so it sorts and behaves like a
			// document.
			get{ return ( this.children != null ) && ( this.children.Count > 0 ); }
		}

		/// <summary>
		/// Gets a value indicating whether this item is a level up item.
		/// </summary>
		public bool IsLevelUp
		{
			get{ return this.Text == LevelUpText; }
		}

		/// <summary>
		/// Gets or sets the file location of the files to be previewed.
		/// </summary>
		public string PreviewFile
		{
			get{ return this.previewFile; }
			set{ this.previewFile = value; }
		}

		/// <summary>
		/// Gets or sets the images of the files to be previewed.
		/// </summary>
		public Image PreviewImage
		{
			get{ return this.previewImage; }
			set
			{
				// The item owns its preview image; assigning a new one disposes the old, so a
				// shared image must not be assigned.
				if ( this.previewImage != null )
				{
					this.previewImage.Dispose();
				}

				this.previewImage = value;
			}
		}

		/// <summary>
		/// Gets or sets the name of the files to be previewed.
		/// </summary>
		public string PreviewName
		{
			get{ return this.previewName; }
			set{ this.previewName = value; }
		}

		/// <summary>
		/// Gets or sets the description of the files to be previewed.
		/// </summary>
		public string PreviewDescription
		{
			get{ return this.previewDescription; }
			set{ this.previewDescription = value; }
		}

		/// <summary>
		/// Gets or sets the preview provider of this item. If this value is not null then the image 
		/// of this item will be created from the preview provider immediately.
		/// </summary>
		public Torvolio.PrilaZo.IO.ILoaderPreviewProvider PreviewProvider
		{
			get{ return this.previewProvider; }
			set{ this.previewProvider = value; }
		}

		internal StructuredListViewItem Parent
		{
			get{ return this.parent; }
			set{ this.parent = value; }
		}

		#endregion

		#region Methods

		#region public Methods

		/// <summary>
		/// Adds a child item.
		/// </summary>
		/// <param name="item">The item to add.</param>
		public void AddChildItem( StructuredListViewItem item )
		{
			// Throws on leaf or level up items, whose children list is null.
			item.parent								= this;
			this.children.Add( item );
		}

		/// <summary>
		/// Creates a clone of the <see cref="ListViewItem"/> to be displayed in the dialog for selecting a file.
		/// </summary>
		public StructuredListViewItem CreateListViewItem()
		{
			StructuredListViewItem newItem			= null;

			// A parentless item is always cloned as an empty root, whatever its text.
			if ( this.IsRoot )
			{
				//	no additional data
				newItem								= new StructuredListViewItem();
			}
			else if ( this.IsLevelUp )
			{
				//	no additional data
				newItem								= new StructuredListViewItem( this.parent );
			}
			else
			{
				newItem								= new StructuredListViewItem( this.itemData, !this.HasChildren );
			}

			newItem.itemData							= this.itemData;
			newItem.parent								= this.parent;
			// The children list is shared, not copied, so changes through the clone show in the
			// tree.
			newItem.children							= this.children;
			newItem.previewFile							= this.previewFile;

			return newItem;
		}

		/// <summary>
		/// Finds any item in the list recursively by testing a unique identifier.
		/// </summary>
		/// <typeparam name="T">The Type of the identifier.</typeparam>
		/// <param name="identifier">The identifier to test.</param>
		/// <returns type="StructuredListViewItem">The StructuredListViewItem or null if it was not found.</returns>
		public StructuredListViewItem FindListViewItem<T>( T identifier )
		{
			UniqueObject<T> uniqueObject			= itemData as UniqueObject<T>;

			if ( uniqueObject != null )
			{
				// Identifier must not be null, since Equals is called on it.
				if ( uniqueObject.Identifier.Equals( identifier ) )
				{
					return this;
				}
			}

			if ( this.children != null )
			{
				// Depth first; the first match in child order is returned.
				foreach ( StructuredListViewItem childItem in this.children )
				{
					StructuredListViewItem item			= childItem.FindListViewItem<T>( identifier );
					
					if ( item != null )
					{
						return item;
					}
				}
			}

			return null;
		}

		/// <summary>
		/// Finds any item in the list recursively by testing the Type of the inner data.
		/// </summary>
		/// <param name="itemDataType">The data Type to test.</param>
		/// <returns>The item or null if it was not found.</returns>
		public StructuredListViewItem FindListViewItemByType( Type itemDataType )
		{
			if ( ( itemData != null ) && itemData.GetType().Equals( itemDataType ) )
			{
				return this;
			}

			if ( this.children != null )
			{
				foreach ( StructuredListViewItem childItem in this.children )
				{
					StructuredListViewItem item			= childItem.FindListViewItemByType( itemDataType );
					
					if ( item != null )
					{
						return item;
					}
				}
			}

			return null;
		}

		#endregion

		#endregion
	}

	#endregion
	#region StructuredListViewItemList

	/// <summary>
	/// Represents a collection for <see cref="StructuredListViewItem"/> objects.
	/// </summary>
	public class StructuredListViewItemList : System.Collections.Generic.List<StructuredListViewItem>
	{
		/// <summary>
		/// Standard constructor.
		/// </summary>
		public StructuredListViewItemList()
			:	base()
		{
		}

		/// <summary>
		/// Constructor which sets the capacity of the list.
		/// </summary>
		/// <param name="capacity"></param>
		public StructuredListViewItemList( int capacity )
			:	base( capacity )
		{
		}

		/// <summary>
		/// Constructor for cloning.
		/// </summary>
		/// <param name="newParentItem"></param>
		/// <param name="source"></param>
		public StructuredListViewItemList( StructuredListViewItem newParentItem, StructuredListViewItemList source )
			:	base( source.Count )
		{
			foreach ( StructuredListViewItem item in source )
			{
				// ListViewItem.Clone gives a plain copy; set Parent here.
				StructuredListViewItem newItem		= (StructuredListViewItem)item.Clone();
				newItem.Parent						= newParentItem;
				Add( newItem );
			}
		}

	}

	#endregion

	#region StructuredListViewSorter

	/// <summary>
	/// Represents a sort method for <see cref="ListViewItem"/> objects.
	/// </summary>
	public class StructuredListViewSorter : IComparer
	{
		public int Compare( object obj1, object obj2 )
		{
			StructuredListViewItem item1			= (StructuredListViewItem)obj1;
			StructuredListViewItem item2			= (StructuredListViewItem)obj2;

			// A non-StructuredListViewItem throws at the cast above, before this check.
			if ( ( item1 == null ) || ( item2 == null ) )
			{
				throw new Torvolio.PrilaZo.BaseArgumentException( "CompareTo: 'object' is not a 'StructuredListViewItem'." );
			}

			if ( item1.HasChildren != item2.HasChildren )
			{
				if ( item1.HasChildren )
				{
					return -1;
				}
				else
				{
					return 1;
				}
			}

			// Uses the culture-sensitive String.CompareTo.
			return item1.Text.CompareTo( item2.Text );
		}
	}

	#endregion
}
