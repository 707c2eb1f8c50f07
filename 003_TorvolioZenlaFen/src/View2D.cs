/*
 * A graphic MDI child window whose constructor asks the view manager for a ViewMap2D and then
 * forwards nearly every window, key, paint and drag event to that map. On Load it picks the
 * starting coordinate mapping: a saved transform, the section line, or a default box. Activation
 * and deactivation also switch the document's undo manager. After Closed the map reference is
 * cleared, so later handlers skip forwarding.
 */
using Torvolio.PrilaZo.Serialization;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.BaseData;
using Torvolio.CyCore.BaseData.Templates.Data1D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
using Torvolio.ZenlaFen.XmlDataManagers;
using Torvolio.CyCore.BaseData.Templates.Data2D;
using Torvolio.CyCore.BaseData.Graphics.GraphDataObjects;
using Torvolio.CyGUI.Base;

namespace Torvolio.ZenlaFen
{
	public class View2D : MDIChild
	{
		#region construction / destruction

		internal View2D()
			: this(null, null, null)
		{}

		/// <summary>
		/// Passes an empty view Guid and no form properties to the full constructor.
		/// </summary>
		public View2D(Form mdiParent, Document document, ViewMan2D viewMan)
			: this(mdiParent, document, viewMan, Guid.Empty, null)
		{ }

		internal View2D(Form mdiParent, Document document, ViewMan2D viewMan,
			Guid viewGuid, CyFormProps formProps)
			: base(mdiParent, document, viewGuid, formProps)
		{
			// Erforderlich für die Unterstützung des Windows Form-Designers
			InitializeComponent();

			// adjust view size
			//
			if (ParentForm != null)
			{
				// With a parent client area of 1000x700 the view becomes 500x400; at 600 wide or
				// 400 high or less, the designer size is kept.
				if (ParentForm.ClientSize.Width > 600)
					Width = ParentForm.ClientSize.Width - 500;
				if (ParentForm.ClientSize.Height > 400)
					Height = ParentForm.ClientSize.Height - 300;
			}

			// Places the view at the top-left corner of the parent's client area.
			Top = 0;
			Left =0;
			
			// set up style
			SetStyle(ControlStyles.UserPaint |
				ControlStyles.AllPaintingInWmPaint |
				ControlStyles.Opaque, true);

			// These styles route all drawing through the Paint handler without erasing the
			// background first; the empty OnPaintBackground below completes this.
			UpdateStyles();

			// now create view
			ViewMap2D viewMap = viewMan.CreateViewMap(this) as ViewMap2D;
			// Any map that is not a ViewMap2D aborts construction with an exception.
			if (viewMap == null)
				throw new BaseInvalidOperationException("viewMap is not of expected type!");
			SetViewMap(viewMap);

			// set title
			string titleBase = ResourceHelper.GetString("strView2DTitle");
			// The title is the document name, the shared separator, then the localized view title,
			// for example "Doc1" + separator + the resource text.
			this.Text = this.Document.DocumentName + CyCore.Document.docNameViewNameSeperator + titleBase;
		}
		#endregion

		#region message handling
		public override bool IsGraphicView
		{
			get { return true; }
		}
		private void View2D_Load(object sender, System.EventArgs e)
		{
			BView2D bView2D = viewMap.ViewFoil as BView2D;
			// A saved transform is used only when the foil is a BView2D and its transform differs
			// from CoordTrans.Empty.
			if (bView2D != null && 
                !bView2D.PersistentCoordTrans.Equals(ViewMap2D.CoordTrans.Empty))
			{
				//Restore Persitent coordinate system
				ViewMap2D view = viewMap as ViewMap2D;
				if (view != null)
				{
					view.InitViewMap(bView2D.PersistentCoordTrans);
				}
			}
			else
			{
				if (ViewMap.ViewMan is ViewManSection)
				{
					ViewManSection viewManSection = ViewMap.ViewMan as ViewManSection;
					// A section view with section data spans the endpoints of its total section
					// line; otherwise it falls back to the box from (-1,-1,-1) to (7,7,7).
					if (viewManSection != null && viewManSection.SectionData != null)
					{
						Line3 line = viewManSection.SectionData.TotalSectionLine;
						ViewMap.InitViewMap(line.p1, line.p2);
					}
					else
					{
						ViewMap.InitViewMap(
							new Vector3(-1, -1, -1),
							new Vector3(7, 7, 7));
					}
				}
				else
				{
					// Non-section views start on the z = 0 plane, from (-1,-1) to (7,7).
					ViewMap.InitViewMap(
						new Vector3(-1, -1, 0),
						new Vector3(7, 7, 0));
				}
			}
		}

		private void View2D_Activated(object sender, EventArgs e)
		{
			if (viewMap != null)
				viewMap.OnActivated(sender, e);
			// Runs on every activation; View2D_Deactivate makes the matching Deactivate call.
			Document.DocUndoManager.Activate();
		}

		private void View2D_Deactivate(object sender, System.EventArgs e)
		{
			if (viewMap != null)
				viewMap.OnDeactivated(sender, e);
			Document.DocUndoManager.Deactivate();
		}

		private void View2D_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			if (viewMap != null)
				viewMap.OnPaint(sender, e);
		}

		private void View2D_SizeChanged(object sender, System.EventArgs e)
		{
			if (viewMap != null)
				viewMap.OnSizeChanged(sender, e);
		}

		private void View2D_Move(object sender, EventArgs e)
		{
		}

		private void View2D_Closing(object sender, CancelEventArgs e)
		{
			if (viewMap != null)
				viewMap.OnClosing(sender, e);
		}

		private void View2D_Closed(object sender, System.EventArgs e)
		{
			if (viewMap != null)
				viewMap.OnClosed(sender, e);

			// Cleared after OnClosed so that any event arriving later is not forwarded to a closed
			// map.
			viewMap = null;
		}

		private void View2D_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// Ctrl+Space opens the common settings dialog and marks the key handled, so the view
			// map never receives it.
			if (e.KeyCode == Keys.Space && e.Control)			//ctrl-space
			{ 
				//ShowCommonSettings dialog
				CyCore.Application.Settings.ShowCommon = true;
				CyCore.Application.Settings.ShowDialog(CyCore.Application.MDIWindow, 
					DialogCreateFlags.ShowEmbedded | DialogCreateFlags.ShowApplyButton, 2);
				e.Handled = true;
			}
			else if (viewMap != null)
				viewMap.OnKeyUp(sender, e);
		}

		private void View2D_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (viewMap != null)
				viewMap.OnKeyDown(sender, e);
		}	

		private void View2D_DragDrop(object sender, DragEventArgs e)
		{
			if (viewMap != null)
				viewMap.OnDragDrop(sender, e);

			// Returns keyboard focus to this window after a drop.
			User32Api.SetFocus(this.Handle);
		}

		private void View2D_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// Brings the MDI parent and this child to the front before the view map sees the drag.
			if (!MdiParent.Focused)
				MdiParent.Activate();
			if (!this.Focused)
				this.Activate();

			if (viewMap != null)
				viewMap.OnDragEnter(sender, e);
		}

		private void View2D_DragLeave(object sender, System.EventArgs e)
		{
			if (viewMap != null)
				viewMap.OnDragLeave(sender, e);
		}

		private void View2D_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
		{
			if (viewMap != null)
				viewMap.OnDragOver(sender, e);
		}

		private void View2D_GiveFeedback(object sender, GiveFeedbackEventArgs e)
		{
			if (viewMap != null)
				viewMap.OnDragGiveFeedback(sender, e);
		}

		private void View2D_QueryContinueDrag(object sender, QueryContinueDragEventArgs e)
		{			
			if (viewMap != null)
				viewMap.OnQueryContinueDrag(sender, e);
		}


		protected override bool ProcessDialogKey(Keys keyData)
		{
			if (viewMap == null)
				return base.ProcessDialogKey (keyData);

			// The view map gets the key first; base processing runs only when the map returns
			// false or there is no map.
			if (!viewMap.ProcessDialogKey(keyData))
				return base.ProcessDialogKey (keyData);

			return true;
		}

		/// <summary>
		/// Left empty so the background is never erased, avoiding flicker; the Paint handler draws
		/// the whole area.
		/// </summary>
		protected override void OnPaintBackground(System.Windows.Forms.PaintEventArgs pevent)
		{
		}
		#endregion

	/// <summary>
	/// Wires every event handler above to this form; the Move handler does nothing.
	/// </summary>
	private void InitializeComponent() {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(View2D));
      this.SuspendLayout();
      this.AllowDrop = true;
      resources.ApplyResources(this, "$this");
      this.BackColor = System.Drawing.Color.White;
      this.Name = "View2D";
      this.ViewName = "2D-View";
      this.Activated += new System.EventHandler(this.View2D_Activated);
      this.Closing += new System.ComponentModel.CancelEventHandler(this.View2D_Closing);
      this.Closed += new System.EventHandler(this.View2D_Closed);
      this.Deactivate += new System.EventHandler(this.View2D_Deactivate);
      this.Load += new System.EventHandler(this.View2D_Load);
      this.SizeChanged += new System.EventHandler(this.View2D_SizeChanged);
      this.DragDrop += new System.Windows.Forms.DragEventHandler(this.View2D_DragDrop);
      this.DragEnter += new System.Windows.Forms.DragEventHandler(this.View2D_DragEnter);
      this.DragOver += new System.Windows.Forms.DragEventHandler(this.View2D_DragOver);
      this.DragLeave += new System.EventHandler(this.View2D_DragLeave);
      this.GiveFeedback += new System.Windows.Forms.GiveFeedbackEventHandler(this.View2D_GiveFeedback);
      this.Paint += new System.Windows.Forms.PaintEventHandler(this.View2D_Paint);
      this.QueryContinueDrag += new System.Windows.Forms.QueryContinueDragEventHandler(this.View2D_QueryContinueDrag);
      this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.View2D_KeyDown);
      this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.View2D_KeyUp);
      this.Move += new System.EventHandler(this.View2D_Move);
      this.ResumeLayout(false);
    }
  }
}
