/*
 * Provides a button that opens a popup holding a vertical 0..100 track bar. The popup is built on
 * first open and reused, and a click anywhere on the button opens it. The container's Opening and
 * Closed events are passed on as PopupOpening and PopupClosed. TrackBar is null until the popup
 * has opened once.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Represents a DropDownSplitButton control for numeric values.
	/// </summary>
	[SuppressMessage( "Microsoft.Design", "CA1036:OverrideMethodsOnComparableTypes" )]
	[ToolboxItem( true )]
	public class NumericDropDown : DropDownSplitButton
	{
		/// <summary>
		/// Created lazily in ShowDropDown; null before the first open.
		/// </summary>
		private System.Windows.Forms.TrackBar		m_trackBar;
		
		public NumericDropDown()
		{
			InitializeComponent();
		}

		#region Events

		/// <summary>Occurs when the popup control is opening.</summary>
		[Description( "Occurs when the popup control is opening." )]
		public event EventHandler					PopupOpening;
		/// <summary>Occurs after the popup control has been closed.</summary>
		[Description( "Occurs after the popup control has been closed." )]
		public event EventHandler					PopupClosed;

		#endregion
		#region Overridden Methods

		/// <summary>
		/// Initializes the <see cref="DropDownControlContainer"/> and opens it.
		/// </summary>
		protected override void ShowDropDown()
		{
			// The track bar and container are built once, then reused on later opens.
			if ( this.controlContainer == null )
			{
				this.m_trackBar						= new TrackBar();
				this.m_trackBar.Orientation			= Orientation.Vertical;
				this.m_trackBar.Size				= new Size( 16, 80 );
				this.m_trackBar.Minimum				= 0;
				this.m_trackBar.Maximum				= 100;
				this.m_trackBar.TickFrequency		= 5;
				// The track bar moves 5 steps on page keys and 1 on arrow keys, matching the tick
				// spacing of 5.
				this.m_trackBar.LargeChange			= 5;
				this.m_trackBar.SmallChange			= 1;
				this.ControlContainer				= new DropDownControlContainer( this.m_trackBar );

				// The handlers are attached only if the field holds a container after the property
				// assignment.
				if ( this.controlContainer != null )
				{
					this.controlContainer.Opening	+= new CancelEventHandler( m_controlContainer_Opening );
					this.controlContainer.Closed	+= new ToolStripDropDownClosedEventHandler( m_controlContainer_Closed );
				}
			}

			base.ShowDropDown();
		}

		protected override void OnClick( EventArgs e )
		{
			base.OnClick (e);

			// Prevents reopening a popup that is already showing.
			if ( !isDropDownVisible )
			{
				this.ShowDropDown();
			}
		}

		#endregion
		#region Properties

		/// <summary>
		/// Gets the Windows.Forms.TrackBar control of this <see cref="NumericDropDown"/>.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public TrackBar TrackBar
		{
			get{ return this.m_trackBar; }
		}

		#endregion
		#region Event Callbacks

		private void m_controlContainer_Opening( object sender, EventArgs e )
		{
			if ( this.PopupOpening != null )
			{
				// The event args passed are null, so handlers must not dereference e.
				this.PopupOpening( this, (EventArgs)null );
			}
		}

		private void m_controlContainer_Closed( object sender, EventArgs e )
		{
			if ( this.PopupClosed != null )
			{
				this.PopupClosed( this, (EventArgs)null );
			}
		}

		#endregion

		#region InitializeComponent

		/// <summary>
		/// With SplitButton and ShowArrow off, the whole face acts as one button.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NumericDropDown));
			this.SuspendLayout();
			// 
			// m_splitButton
			// 
			this.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control;
			this.FlatAppearance.BorderSize = 0;
			this.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control;
			this.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control;
			resources.ApplyResources(this, "$this");
			this.ShowArrow = false;
			this.SplitButton = false;
			this.SplitSectionWidth = 12;
			// 
			// NumericDropDown
			// 
			this.ResumeLayout(false);
		}

		#endregion
	}
}
