/*
 * An MDI child form that shows a 2D graphic view of a Document. The constructor sizes the form
 * against its parent, switches to owner-drawn painting and asks the ViewMan2D for a ViewMap2D.
 * Nearly every form event is then forwarded to viewMap when it is not null. The view adds its own
 * tooltip: a mouse rest starts a timer, and the tick asks viewMap for information at that point.
 * Load sets the initial view extents, and Closed clears viewMap and disposes the tooltip parts.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;



namespace Torvolio.ZenlaFen
{
	public class View2D : MDIChild
	{
		// The tooltip of what the mouse rests over (the view map's), shown while View > Tool Tips is on.
		private readonly ToolTip toolTip = new ToolTip();
		private readonly Timer toolTipTimer = new Timer();
		private Point toolTipPoint;

		internal View2D() : this( null, null, null )
		{}

		/// <summary>
		/// Public entry point; it uses an empty key and no form properties.
		/// </summary>
		public View2D( Form mdiParent, Document document,
			ViewMan2D viewMan )
			: this( mdiParent, document, viewMan, Guid.Empty, null )
		{}

		internal View2D( Form mdiParent, Document document,
			ViewMan2D viewMan, Guid key, CyFormProps formProps )
			: base( mdiParent, document, key, formProps )
		{
			InitializeComponent();

			// Example: a parent client area of 1200x800 gives 700x500. At a width of 600 or less,
			// or a height of 400 or less, that dimension keeps its designer value.
			if ( ParentForm != null )
			{
				if ( ParentForm.ClientSize.Width > 600 )
				{
					this.Width = ParentForm.ClientSize.Width - 500;
				}
				if ( ParentForm.ClientSize.Height > 400 )
				{
					this.Height = ParentForm.ClientSize.Height - 300;
				}
			}

			// Placed at the top-left corner of the parent's client area.
			this.Top = 0;
			this.Left = 0;
			
			
			
			// Sets the necessary drawing style properties (optimized for flickering).
			SetStyle( ControlStyles.UserPaint
				| ControlStyles.Opaque
				| ControlStyles.AllPaintingInWmPaint, true );
			// Applies the styles set above to the window that already exists.
			UpdateStyles();

			
			// Initializes the images and the view map.
			ViewMap2D vm2D = viewMan.CreateViewMap( this ) as ViewMap2D;
			
			// Reached when the view manager returns null or a map of another type; the view never
			// runs without a ViewMap2D.
			if ( vm2D == null )
			{
				throw new BaseInvalidOperationException(
					"viewMap is not of expected type!" );
			}
			
			SetViewMap( vm2D );
			// The view map holds a single click back with the form timer (to tell it from a
			// double click) and takes it at the timer's tick.
			FormTimer.Tick += new System.EventHandler( this.OnView2DFormTimer );
			// The rest delay equals the tooltip's own initial delay.
			toolTipTimer.Interval = toolTip.InitialDelay;
			toolTipTimer.Tick += new System.EventHandler( this.OnView2DToolTipTimer );

			string viewName = ResourceHelper.GetString( "strView2DTitle" );
			// Title is the document name, the separator, then the localized view name.
			this.Text = Document.DocumentName + Torvolio.CyCore.Document.docNameViewNameSeperator + viewName;
		}

		public override bool IsGraphicView
		{
			get { return true; }
		}

		#region Event handling

		/// <summary>
		/// Picks the initial extents: a stored coordinate transform if one is set, else the section
		/// line of a section view, else a default box.
		/// </summary>
		void OnLoad( Object sender, System.EventArgs e )
		{
			BView2D view = viewMap.ViewFoil as BView2D;
			if ( view != null && !view.PersistentCoordTrans.Equals(
				ViewMap2D.CoordTrans.Empty ) )
			{
				ViewMap2D viewMap2D = viewMap as ViewMap2D;
				if ( viewMap2D != null )
				{
					viewMap2D.InitViewMap( view.PersistentCoordTrans );
				}
			}
			else
			{
				if ( ViewMap.ViewMan is ViewManSection )
				{
					ViewManSection vms = ViewMap.ViewMan as ViewManSection;
					if ( vms != null && vms.SectionData != null )
					{
						Line3 sl = vms.SectionData.TotalSectionLine;
						
						// The endpoints of the total section line become the view extents.
						ViewMap.InitViewMap( sl.p1, sl.p2 );
					}
					else
					{
						// Section view without section data falls back to the box from (-1,-1,-1)
						// to (7,7,7).
						ViewMap.InitViewMap(
							new Vector3( -1, -1, -1 ),
							new Vector3( 7, 7, 7 ) );
					}
				}
				else
				{
					// A plain 2D view gets a flat box from (-1,-1,0) to (7,7,0).
					ViewMap.InitViewMap(
						new Vector3( -1, -1, 0 ),
						new Vector3( 7, 7, 0 ) );
				}
			}
		}

		void OnView2DActivated( Object sender, System.EventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnActivated( sender, e );
			}
			// Paired with the Deactivate call in OnView2DDeactivated.
			Document.DocUndoManager.Activate();
		}

		void OnView2DDeactivated( Object sender, System.EventArgs e )
		{
			// Losing activation closes any open tooltip.
			HideToolTip();
			if ( viewMap != null )
			{
				viewMap.OnDeactivated( sender, e );
			}
			Document.DocUndoManager.Deactivate();
		}

		void OnView2DPaint( Object sender, PaintEventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnPaint( sender, e );
			}
		}

		void OnView2DSizeChanged( Object sender, System.EventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnSizeChanged( sender, e );
			}
		}

		void OnView2DMouseDown( Object sender, MouseEventArgs e )
		{
			HideToolTip();
			if ( viewMap != null )
			{
				viewMap.OnMouseDown( sender, e );
			}
		}

		void OnView2DMouseMove( Object sender, MouseEventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnMouseMove( sender, e );
			}
			// A move hides the tooltip; it comes again when the mouse rests without a button held.
			if ( e.Location != toolTipPoint )
			{
				HideToolTip();
				toolTipPoint = e.Location;
				// With a button held, for example while dragging, no timer starts and no tooltip
				// appears.
				if ( e.Button == MouseButtons.None )
					toolTipTimer.Start();
			}
		}

		void OnView2DToolTipTimer( Object sender, System.EventArgs e )
		{
			// Stopped first, so each rest shows the tooltip at most once.
			toolTipTimer.Stop();
			MDIParent main = MdiParent as MDIParent;
			// Shows nothing after close, with tooltips switched off, or when another child is
			// active; if the parent is not an MDIParent, only the viewMap check applies.
			if ( viewMap == null || ( main != null && ( !main.ToolTipsEnabled || main.ActiveMdiChild != this ) ) )
				return;
			using ( ObjectToolTipInfo info = viewMap.GetToolTipInfoAtPoint( toolTipPoint ) )
			{
				if ( info != null && !info.IsEmpty )
				{
					toolTip.ToolTipTitle = info.ToolTipTitle;
					// The texts break their lines with <br/>.
					toolTip.Show( ( info.ToolTipText ?? "" ).Replace( "<br/>", Environment.NewLine ), this,
						toolTipPoint.X, toolTipPoint.Y + SystemInformation.CursorSize.Height );
				}
			}
		}

		void HideToolTip()
		{
			toolTipTimer.Stop();
			toolTip.Hide( this );
		}

		void OnView2DMouseUp( Object sender, MouseEventArgs e )
		{
			if ( viewMap != null )
			{
				// The view map and the running tool fill the menu of a right click; the view shows it.
				ContextMenu contextMenu = e.Button == MouseButtons.Right ? new ContextMenu() : null;
				viewMap.OnMouseUp( sender, e, contextMenu );
				if ( contextMenu != null && contextMenu.MenuItems.Count > 0 )
				{
					contextMenu.Show( this, new Point( e.X, e.Y ) );
				}
			}
		}

		void OnView2DMouseWheel( Object sender, MouseEventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnMouseWheel( sender, e );
			}
		}

		void OnView2DMouseEnter( Object sender, System.EventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnMouseEnter( sender, e );
			}
		}

		void OnView2DMouseLeave( Object sender, System.EventArgs e )
		{
			HideToolTip();
			if ( viewMap != null )
			{
				viewMap.OnMouseLeave( sender, e );
			}
		}

		void OnView2DDoubleClick( Object sender, System.EventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnDoubleClick( sender, e );
			}
		}

		void OnView2DFormTimer( Object sender, System.EventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnFormTimer( sender, e );
			}
		}

		void OnView2DMove(Object sender, System.EventArgs e)
		{
			// Nothing todo
		}

		void OnView2DClosing( Object sender, System.ComponentModel.CancelEventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnClosing( sender, e );
			}
		}

		void OnView2DClosed( Object sender, System.EventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnClosed( sender, e );
			}
			// Later events find viewMap null and are not forwarded; the timer and tooltip are
			// freed here.
			viewMap = null;
			toolTipTimer.Dispose();
			toolTip.Dispose();
		}

		void OnView2DKeyUp( Object sender, System.Windows.Forms.KeyEventArgs e )
		{
			// Show App Common Settings-UserControl
			if ( e.KeyCode == Keys.Space && e.Control )
			{
				CyCore.Application.Settings.ShowCommon = true;
				CyCore.Application.Settings.ShowDialog(
					CyCore.Application.MDIWindow,
					(DialogCreateFlags) 6, 2 );

				e.Handled = true;
			}
			else if ( viewMap != null )
			{
				viewMap.OnKeyUp( sender, e );
			}
		}

		void OnView2DKeyDown( Object sender, System.Windows.Forms.KeyEventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnKeyDown( sender, e );
			}
		}

		void OnView2DDragDrop( Object sender, DragEventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnDragDrop( sender, e );
			}
			// To sent the focus...
			Torvolio.PrilaZo.Win32.User32Api.SetFocus( this.Handle );
		}

		void OnView2DDragEnter( Object sender, DragEventArgs e )
		{
			// Activates the parent and then this view, so the drag enters the active child.
			if ( !MdiParent.Focused )
			{
				MdiParent.Activate();
			}

			if ( !Focused )
			{
				this.Activate();
			}



			if ( viewMap != null )
			{
				viewMap.OnDragEnter( sender, e );
			}
		}

		void OnView2DDragLeave( Object sender, System.EventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnDragLeave( sender, e );
			}
		}

		void OnView2DDragOver( Object sender, DragEventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnDragOver( sender, e );
			}
		}

		void OnView2DDragGiveFeedback( Object sender, GiveFeedbackEventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnDragGiveFeedback( sender, e );
			}
		}

		void OnView2DQueryContinueDrag( Object sender, QueryContinueDragEventArgs e )
		{
			if ( viewMap != null )
			{
				viewMap.OnQueryContinueDrag( sender, e );
			}
		}
		#endregion

		#region Keys handling

		protected override bool ProcessDialogKey( Keys keyData )
		{
			if ( viewMap == null )
			{
				return base.ProcessDialogKey( keyData );
			}
			// viewMap gets the first chance at the key; the base class handles it only if viewMap
			// declines.
			if ( viewMap.ProcessDialogKey( keyData ) )
			{
				return true;
			}

			return base.ProcessDialogKey( keyData );
		}
		#endregion

		#region Drawing handling

		/// <summary>
		/// With Opaque set and no background erase, any area the Paint handler does not draw keeps
		/// its old pixels.
		/// </summary>
		protected override void OnPaintBackground( PaintEventArgs pevent )
		{
			// DO NOT delete this overwrite, otherwise windows does not handle
			// paint requests as quick as we need it.
			// The flickering would not be stopped without this overwrite.
		}
		#endregion

		#region Base3D-Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();
			//
			// this
			//
			AllowDrop = true;
			ComponentResourceManager resources =
				new ComponentResourceManager( typeof( View2D ) );
			resources.ApplyResources( this, "$this" );
			BackColor = Color.White;
			Name = "View2D";
			ViewName = "2D-View";

			// Add this delegate here
			this.Activated += new System.EventHandler(this.OnView2DActivated);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.OnView2DClosing);
			this.Closed += new System.EventHandler(this.OnView2DClosed);
			this.Deactivate += new System.EventHandler(this.OnView2DDeactivated);
			this.Load += new System.EventHandler(this.OnLoad);
			this.SizeChanged += new System.EventHandler(this.OnView2DSizeChanged);
			this.DragDrop += new System.Windows.Forms.DragEventHandler(OnView2DDragDrop);
			this.DragEnter += new System.Windows.Forms.DragEventHandler(this.OnView2DDragEnter);
			this.DragOver += new System.Windows.Forms.DragEventHandler(this.OnView2DDragOver);
			this.DragLeave += new System.EventHandler(this.OnView2DDragLeave);
			this.GiveFeedback += new System.Windows.Forms.GiveFeedbackEventHandler(this.OnView2DDragGiveFeedback);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.OnView2DPaint);
			this.QueryContinueDrag += new System.Windows.Forms.QueryContinueDragEventHandler(this.OnView2DQueryContinueDrag);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(OnView2DKeyDown);
			this.KeyUp += new System.Windows.Forms.KeyEventHandler(OnView2DKeyUp);
			this.Move += new System.EventHandler(this.OnView2DMove);
			this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnView2DMouseDown);
			this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.OnView2DMouseMove);
			this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.OnView2DMouseUp);
			this.MouseWheel += new System.Windows.Forms.MouseEventHandler(this.OnView2DMouseWheel);
			this.MouseEnter += new System.EventHandler(this.OnView2DMouseEnter);
			this.MouseLeave += new System.EventHandler(this.OnView2DMouseLeave);
			this.DoubleClick += new System.EventHandler(this.OnView2DDoubleClick);
			this.ResumeLayout( false );

		}
		#endregion
	}
}
