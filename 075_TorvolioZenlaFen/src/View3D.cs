/*
 * Shows a document's 3D scene in an MDI child window. The constructor attaches a handler to each
 * form event, then asks the view manager for a view map and accepts it only if it is a ViewMap3D.
 * Each handler passes its event on to the view map while one is set. Activation and deactivation
 * also switch the document's undo manager. Once the closed handler clears the map, the null checks
 * make later events do nothing.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;


namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// The 3D view of a document: an MDI child whose ViewMap3D draws the scene into the form and
	/// gets the form's input, paint and size events.
	/// </summary>
	public class View3D : MDIChild
	{
		/// <summary>
		/// Passes Guid.Empty as key and null form properties, so the base form gets neither a key
		/// nor saved form settings.
		/// </summary>
		public View3D( Form mdiParent, Document document, ViewMan3D viewMan )
			: this( mdiParent, document, viewMan, Guid.Empty, null )
		{}

		/// <summary>
		/// viewMan must not be null, because CreateViewMap is called on it below.
		/// </summary>
		internal View3D( Form mdiParent, Document document,
			ViewMan3D viewMan, Guid key, CyFormProps formProps )
			: base( mdiParent, document, key, formProps )
		{
			// ResumeLayout(false) ends the suspension without forcing an immediate layout pass.
			SuspendLayout();
			AllowDrop = true;
			BackColor = Color.White;
			Name = "View3D";
			ViewName = "3D-View";
			Activated += new EventHandler( OnView3DActivated );
			Deactivate += new EventHandler( OnView3DDeactivated );
			Closing += new CancelEventHandler( OnView3DClosing );
			Closed += new EventHandler( OnView3DClosed );
			Paint += new PaintEventHandler( OnView3DPaint );
			SizeChanged += new EventHandler( OnView3DSizeChanged );
			KeyDown += new KeyEventHandler( OnView3DKeyDown );
			KeyUp += new KeyEventHandler( OnView3DKeyUp );
			DragDrop += new DragEventHandler( OnView3DDragDrop );
			DragEnter += new DragEventHandler( OnView3DDragEnter );
			DragOver += new DragEventHandler( OnView3DDragOver );
			DragLeave += new EventHandler( OnView3DDragLeave );
			ResumeLayout( false );

			// The scene is drawn into the window without a background erase.
			SetStyle( ControlStyles.UserPaint | ControlStyles.Opaque | ControlStyles.AllPaintingInWmPaint, true );
			UpdateStyles();

			// A map of any other type throws here, so no View3D is ever built without a ViewMap3D.
			ViewMap3D vm3D = viewMan.CreateViewMap( this ) as ViewMap3D;
			if ( vm3D == null )
			{
				throw new BaseInvalidOperationException( "viewMap is not of expected type!" );
			}
			// The view number counts views already in Document.Views: with two views open, the
			// title gets the number 3.
			SetViewMap( vm3D );

			// Title is the document name, the separator and the numbered view name.
			Text = Document.DocumentName + Document.docNameViewNameSeperator
				+ string.Format( ResourceHelper.GetString( "strView3DTitle" ), Document.Views.Count + 1 );
		}

		public override bool IsGraphicView
		{
			get { return true; }
		}

		void OnView3DActivated( object sender, EventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnActivated( sender, e );
			// The undo manager is activated even when no view map is set.
			Document.DocUndoManager.Activate();
		}

		void OnView3DDeactivated( object sender, EventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnDeactivated( sender, e );
			Document.DocUndoManager.Deactivate();
		}

		void OnView3DPaint( object sender, PaintEventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnPaint( sender, e );
		}

		void OnView3DSizeChanged( object sender, EventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnSizeChanged( sender, e );
		}

		void OnView3DClosing( object sender, CancelEventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnClosing( sender, e );
		}

		void OnView3DClosed( object sender, EventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnClosed( sender, e );
			// Cleared after forwarding, so events that arrive after closing are skipped by the
			// null checks.
			viewMap = null;
		}

		void OnView3DKeyDown( object sender, KeyEventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnKeyDown( sender, e );
		}

		void OnView3DKeyUp( object sender, KeyEventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnKeyUp( sender, e );
		}

		void OnView3DDragDrop( object sender, DragEventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnDragDrop( sender, e );
		}

		void OnView3DDragEnter( object sender, DragEventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnDragEnter( sender, e );
		}

		void OnView3DDragOver( object sender, DragEventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnDragOver( sender, e );
		}

		void OnView3DDragLeave( object sender, EventArgs e )
		{
			if ( viewMap != null )
				viewMap.OnDragLeave( sender, e );
		}

		protected override bool ProcessDialogKey( Keys keyData )
		{
			// The view map sees each dialog key first; only a key it does not consume reaches the
			// base form's handling.
			if ( viewMap != null && viewMap.ProcessDialogKey( keyData ) )
				return true;
			return base.ProcessDialogKey( keyData );
		}

		protected override void OnPaintBackground( PaintEventArgs pevent )
		{
			// The view map paints the whole client area.
		}
	}
}
