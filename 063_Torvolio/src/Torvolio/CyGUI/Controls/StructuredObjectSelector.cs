/*
 * Provides a drop-down button whose popup is a StructuredListView for choosing a leaf item from a
 * tree. The list is built on the first open and takes the current RootItem; later RootItem changes
 * are forwarded to it. When the popup opens, the current selection is highlighted. Double-clicking
 * a leaf sets SelectedItem and closes the popup, and Escape closes it without a change.
 * SelectedItem drives the button text, icon and tooltip. SelectionChanged fires only once the list
 * has been created, so values set during setup raise no event.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Data;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Represents a DropDownSplitButton control for selecting a file from a tree structure.
	/// </summary>
	[ToolboxItem( true )]
	[DefaultEvent( "SelectionChanged" )]
	public class StructuredObjectSelector : DropDownSplitButton
	{
		#region Members

		/// <summary>
		/// Static, so every instance shares the same two icons, loaded once per type.
		/// </summary>
		private static readonly Image								m_FileSelectionOk				= ResourceHelper.LoadBitmap( "imgFileSelectOk" );
		private static readonly Image								m_FileSelectionWarn				= ResourceHelper.LoadBitmap( "imgFileSelectWarn" );

		private StructuredListViewItem								m_RootItem;
		private StructuredListViewItem								m_SelectedItem;
		private StructuredListView									m_dropDownTreeView;
		/// <summary>
		/// Shows the full text, since the button face may cut it off with an ellipsis.
		/// </summary>
		private readonly ToolTip									m_ToolTip;

		#endregion
		#region Constructor/ Destructor

		public StructuredObjectSelector()
			:	base()
		{
			InitializeComponent();

			this.m_ToolTip							= new ToolTip();
			this.m_ToolTip.InitialDelay				= 300;

			this.textFormatFlags					= TextFormatFlags.EndEllipsis;
		}

		protected override void Dispose( bool disposing )
		{
			if ( disposing )
			{
				// The tooltip is disposed here because it is not added to a component container.
				this.m_ToolTip.Dispose();
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Overridden Methods

		protected override void ShowDropDown()
		{
			// The list and container are created only once and reused on later opens.
			if ( this.controlContainer == null )
			{
				this.m_dropDownTreeView						= new StructuredListView();
				this.m_dropDownTreeView.BorderStyle			= BorderStyle.FixedSingle;
				// A fixed 200x480 popup.
				this.m_dropDownTreeView.Height				= 480;
				this.m_dropDownTreeView.Width				= 200;
				// The root is first handed over here; setting RootItem after the first open passes it
				// on to the list.
				this.m_dropDownTreeView.RootItem			= this.m_RootItem;
				
				this.m_dropDownTreeView.KeyDown				+= new KeyEventHandler( m_listView_KeyDown );
				this.m_dropDownTreeView.DoubleClick			+= new EventHandler( m_listView_DoubleClick );

				this.ControlContainer						= new DropDownControlContainer( this.m_dropDownTreeView );

				if ( this.controlContainer != null )
				{
					// Opened, not Opening, is used so the list is already shown when the selection
					// is set and focus is given.
					this.controlContainer.Opened			+= new EventHandler( m_controlContainer_Opened );
				}
			}

			base.ShowDropDown();
		}

		#endregion
		
		#region Events

		/// <summary>Occurs when the user selected a file.</summary>
		[Description("Occurs when the user selected a file.")]
		public event SelectionChangedEventHandler SelectionChanged;

		#endregion

		#region Event Callbacks

		void m_controlContainer_Opened( object sender, EventArgs e )
		{
			if ( this.m_dropDownTreeView != null )
			{
				// Matching is by reference or by shared ItemData; focus moves to the list only
				// when a match is found.
				if ( this.m_dropDownTreeView.SelectItem( this.m_SelectedItem ) )
				{
					this.m_dropDownTreeView.Focus();
				}
			}
		}

		private void m_listView_DoubleClick( object sender, EventArgs e )
		{
			if ( this.m_dropDownTreeView.SelectedItems.Count > 0 )
			{
				StructuredListViewItem item				= this.m_dropDownTreeView.SelectedItems[0] as StructuredListViewItem;
				// Items with children are folders and are ignored here; a folder with no children
				// counts as a leaf and can be selected.
				if ( ( item != null ) && !item.HasChildren )
				{
					this.SelectedItem				= item;
					this.controlContainer.Close();
				}
			}
		}

		private void m_listView_KeyDown( object sender, KeyEventArgs e )
		{
			if ( e.KeyCode == Keys.Escape )
			{
				this.controlContainer.Close();
			}
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the selected command item.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public StructuredListViewItem SelectedItem
		{
			get{ return this.m_SelectedItem; }
			// Null is allowed and shows the no-selection text with the warning icon.
			set
			{
				this.m_SelectedItem						= value;

				if ( this.m_SelectedItem != null )
				{
					this.Text							= this.m_SelectedItem.Text;
					this.Image							= m_FileSelectionOk;
				}
				else
				{
					this.Text							= ResourceHelper.GetString( "strNoFileSelection" );
					this.Image							= m_FileSelectionWarn;
				}

				m_ToolTip.SetToolTip( this, this.Text );

				// No event is raised until the drop-down has been opened at least once.
				if ( this.m_dropDownTreeView != null )
				{
					this.FireSelectionChanged( new StructuredItemEventArgs( this.m_SelectedItem ) );
				}
			}
		}

		/// <summary>
		/// Gets or sets the root item.
		/// </summary>
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
		public StructuredListViewItem RootItem
		{
			get{ return this.m_RootItem; }
			set
			{
				this.m_RootItem = value;
				if ( this.m_dropDownTreeView != null )
				{
					// Rebuilds the list when it exists and auto update is on.
					this.m_dropDownTreeView.RootItem	= value;
				}
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Called when <see cref="SelectionChanged"/> occurs.
		/// </summary>
		protected virtual void FireSelectionChanged( StructuredItemEventArgs e )
		{
			if ( this.SelectionChanged != null )
			{
				SelectionChanged( this, e );
			}
		}

		#region InitializeComponent

		/// <summary>
		/// SplitButton is off, so the whole button opens the drop-down.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StructuredObjectSelector));
			this.SuspendLayout();
			// 
			// StructuredObjectSelector
			// 
			resources.ApplyResources(this, "$this");
			this.SplitButton = false;
			this.ResumeLayout(false);
		}

		#endregion

		#endregion
	}
}
