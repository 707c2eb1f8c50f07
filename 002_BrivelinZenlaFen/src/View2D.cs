/*
 * Hosts a 2D graphic view inside the MDI parent. The constructor obtains a ViewMap2D from the
 * supplied view manager and titles the window. Nearly every form event is then forwarded to that
 * view map while one is attached. The form paints opaque and skips its own background, so drawing
 * is left entirely to the view map. After Closed the view map is dropped, and the null checks turn
 * later forwarding into no-ops.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.CodeDom.Compiler;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Brivelin.CyGUI;
using Brivelin.CyVisu.Logger;
using Brivelin.CyCore;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Exceptions;
using Brivelin.PrilaZo.Serialization;
using Brivelin.PrilaZo.Win32;

namespace Brivelin.ZenlaFen
{
	/// <summary>
	/// MDIChild form for 2D-Views.
	/// </summary>
	public class View2D : MDIChild
	{
		internal View2D() : this(null, null, null)
		{
		}

		/// <summary>
		/// Constructor for Creating an empty MDI Child 2D-View with the specified Parent.
		/// </summary>
		/// <param name="mdiParent">the MDI Parent form</param>
		/// <param name="document">the owner Document</param>
		/// <param name="viewMan">the view MAN of this View2D</param>
		public View2D(System.Windows.Forms.Form mdiParent, Document document, ViewMan2D viewMan)
			: this(mdiParent, document, viewMan, Guid.Empty, null)
		{
		}

		/// <summary>
		/// Designer setup and style flags come first, then the view map is created from viewMan for
		/// this form and attached before the title is built from Document. If CreateViewMap does
		/// not return a ViewMap2D, the constructor throws.
		/// </summary>
		internal View2D(System.Windows.Forms.Form mdiParent, Document document, ViewMan2D viewMan, Guid formId, CyFormProps formProps) : base(mdiParent, document, formId, formProps)
		{
			InitializeComponent();
			// UserPaint with AllPaintingInWmPaint and Opaque stops Windows Forms from erasing the
			// background, leaving every pixel to the view map's paint; UpdateStyles applies the
			// flags.
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.Opaque, true);
			UpdateStyles();

			ViewMap2D viewMap2D = viewMan.CreateViewMap(this) as ViewMap2D;

			if (viewMap2D == null)
			{
				throw new BaseInvalidOperationException("viewMap is not of expected type!");
			}
			else
			{
				SetViewMap(viewMap2D);
				
				string title = ResourceHelper.GetString("strView2DTitle");

				// The title joins the document name, the document's separator and the localised
				// view title, in that order.
				Text = Document.DocumentName + Document.docNameViewNameSeperator + title;
			}
		}

		public override bool IsGraphicView
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Picks the initial mapping in priority order. A non-empty persisted coordinate transform
		/// on the view foil wins. Otherwise a section view manager fits the view to its total
		/// section line, and any other view starts from the box (-1,-1,0) to (7,7,0).
		/// </summary>
		private void View2D_Load(object sender, System.EventArgs e)
		{
			BView2D viewFoil = viewMap.ViewFoil as BView2D;
			
			if (viewFoil != null)
			{
				if (!viewFoil.PersistentCoordTrans.Equals(ViewMap2D.CoordTrans.Empty))
				{
					ViewMap2D viewMap2D = viewMap as ViewMap2D;
					
					if (viewMap2D != null)
					{
						viewMap2D.InitViewMap(viewFoil.PersistentCoordTrans);
					}
					// Returns even when viewMap is not a ViewMap2D, so the fallbacks below never
					// run once a persisted transform exists.
					return;
				}
			}

			if (ViewMap.ViewMan is ViewManSection)
			{
				ViewManSection viewManSection = ViewMap.ViewMan as ViewManSection;
				
				if (viewManSection != null && viewManSection.SectionData != null)
				{
					Line3 sectionLine = viewManSection.SectionData.TotalSectionLine;

					ViewMap.InitViewMap(sectionLine.p1, sectionLine.p2);
				}
				else
				{
					// A section manager without section data falls back to the cube (-1,-1,-1) to
					// (7,7,7).
					ViewMap.InitViewMap(new Vector3(-1, -1, -1), new Vector3(7, 7, 7));
				}
			}
			else
			{
				ViewMap.InitViewMap(new Vector3(-1, -1, 0), new Vector3(7, 7, 0));
			}
		}

        private void View2D_Activated(object sender, EventArgs e)
        {
            if (viewMap != null)
            {
                viewMap.OnActivated(sender, e);
            }

            // The document's undo manager follows the window's activation whether or not a view
            // map is attached.
            Document.DocUndoManager.Activate();
        }

        private void View2D_Deactivate(object sender, EventArgs e)
        {
            if (viewMap != null)
            {
                viewMap.OnDeactivated(sender, e);
            }

            Document.DocUndoManager.Deactivate();
        }

        private void View2D_Paint(object sender, PaintEventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnPaint(sender, e);
			}
		}

		private void View2D_SizeChanged(object sender, EventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnSizeChanged(sender, e);
			}
		}

		private void View2D_Move(object sender, EventArgs e)
		{
		}

		private void View2D_Closing(object sender, CancelEventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnClosing(sender, e);
			}
		}

		private void View2D_Closed(object sender, EventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnClosed(sender, e);
			}

			viewMap = null;
		}

		private void View2D_KeyUp(object sender, KeyEventArgs e)
		{
			// Ctrl+Space is consumed here and opens the application settings dialog with the
			// common settings shown; any other key release goes to the view map.
			if (e.KeyCode == System.Windows.Forms.Keys.Space && e.Control)
			{
				Brivelin.CyCore.Application.Settings.ShowCommon = true;
				
				Brivelin.CyCore.Application.Settings.ShowDialog(Brivelin.CyCore.Application.MDIWindow, DialogCreateFlags.OKCancel, 2);
				e.Handled = true;
			}
			else
			{
				if (viewMap != null)
				{
					viewMap.OnKeyUp(sender, e);
				}
			}
		}

		private void View2D_KeyDown(object sender, KeyEventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnKeyDown(sender, e);
			}
		}

		private void View2D_DragDrop(object sender, DragEventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnDragDrop(sender, e);
			}

			User32Api.SetFocus(Handle);
		}

		/// <summary>
		/// Brings the MDI parent and then this child forward when a drag enters, before the view
		/// map sees the event.
		/// </summary>
		private void View2D_DragEnter(object sender, DragEventArgs e)
		{
			if (!MdiParent.Focused)
			{
				MdiParent.Activate();
			}

			if (!Focused)
			{
				Activate();
			}

			if (viewMap != null)
			{
				viewMap.OnDragEnter(sender, e);
			}
		}

		private void View2D_DragLeave(object sender, EventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnDragLeave(sender, e);
			}
		}

		private void View2D_DragOver(object sender, DragEventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnDragOver(sender, e);
			}
		}

		private void View2D_GiveFeedback(object sender, GiveFeedbackEventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnDragGiveFeedback(sender, e);
			}
		}		

		private void View2D_QueryContinueDrag(object sender, QueryContinueDragEventArgs e)
		{
			if (viewMap != null)
			{
				viewMap.OnQueryContinueDrag(sender, e);
			}
		}

		protected override bool ProcessDialogKey(Keys keyData)
		{
			if (viewMap == null)
			{
				return base.ProcessDialogKey(keyData);
			}
			else
			{
				// The view map sees the key first; normal dialog-key processing runs only if it
				// returns false.
				return viewMap.ProcessDialogKey(keyData) || base.ProcessDialogKey(keyData);
			}
		}

		// Use ViewMap for Background
		protected override void OnPaintBackground(PaintEventArgs pevent)
		{
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(View2D));
			this.SuspendLayout();
			this.AllowDrop = true;
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.Color.White;
			this.Name = "View2D";
			ViewName = "2D-View";
			this.QueryContinueDrag += new System.Windows.Forms.QueryContinueDragEventHandler(View2D_QueryContinueDrag);
			this.Deactivate += new System.EventHandler(View2D_Deactivate);
			this.DragDrop += new System.Windows.Forms.DragEventHandler(View2D_DragDrop);
			this.Paint += new System.Windows.Forms.PaintEventHandler(View2D_Paint);
			this.SizeChanged += new System.EventHandler(View2D_SizeChanged);
			this.Closed += new System.EventHandler(View2D_Closed);
			this.DragOver += new System.Windows.Forms.DragEventHandler(View2D_DragOver);
			this.Activated += new System.EventHandler(View2D_Activated);
			this.DragLeave += new System.EventHandler(View2D_DragLeave);
			this.Move += new System.EventHandler(View2D_Move);
			this.Closing += new System.ComponentModel.CancelEventHandler(View2D_Closing);
			this.GiveFeedback += new System.Windows.Forms.GiveFeedbackEventHandler(View2D_GiveFeedback);
			this.DragEnter += new System.Windows.Forms.DragEventHandler(View2D_DragEnter);
			this.KeyUp += new System.Windows.Forms.KeyEventHandler(View2D_KeyUp);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(View2D_KeyDown);
			this.Load += new System.EventHandler(View2D_Load);
			this.ResumeLayout(false);
        }
    }
}
