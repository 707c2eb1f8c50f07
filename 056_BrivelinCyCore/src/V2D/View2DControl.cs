using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A small 2D view for dialogs and previews: it shows 2D objects (<see cref="V2DObject"/>)
	/// added to it in a document of its own, through a top view manager and its view map. The
	/// drawing surface is a <see cref="ZoomControl"/> (the view of the view map) filling the
	/// control; mouse and key input reach the control's events and, with
	/// <see cref="UserInteraction"/>, the view map (the mouse wheel zooms with <see cref="AllowZoom"/>).
	/// </summary>
	public class View2DControl : UserControl, System.ComponentModel.ISupportInitialize
	{
		/// <summary>
		/// The view of the control's view map: a borderless form without title hosted in the
		/// control, on which the view map draws.
		/// </summary>
		public class ZoomControl : Form, IView
		{
			private readonly View2DControl owner;
			private readonly Guid viewGuid = Guid.NewGuid();
			private readonly Timer formTimer = new Timer();
			private IViewMap viewMap;
			private BFoil activeFoil;

			public ZoomControl(View2DControl owner)
			{
				this.owner = owner;
				this.TopLevel = false;
				this.FormBorderStyle = FormBorderStyle.None;
				this.ShowInTaskbar = false;
				this.Dock = DockStyle.Fill;
				this.Size = new Size(Math.Max(1, owner.ClientSize.Width), Math.Max(1, owner.ClientSize.Height));
				SetStyle(ControlStyles.UserPaint | ControlStyles.Opaque | ControlStyles.AllPaintingInWmPaint, true);
				UpdateStyles();
			}

			/// <summary>
			/// The control the view map draws on and invalidates: this form.
			/// </summary>
			public Control Child
			{
				get { return this; }
			}

			public Guid ViewGuid
			{
				get { return this.viewGuid; }
			}

			public bool IsGraphicView
			{
				get { return true; }
			}

			public Document Document
			{
				get { return this.owner.Document; }
				set { this.owner.Document = value; }
			}

			public BFoil ActiveFoil
			{
				get { return this.activeFoil; }
				set { this.activeFoil = value; }
			}

			public IViewMap ViewMap
			{
				get { return this.viewMap; }
				set { this.viewMap = value; }
			}

			public string ViewName
			{
				get { return this.Text; }
				set { this.Text = value; }
			}

			public ICyPersistFormProps FormProps
			{
				get { return null; }
			}

			public Timer FormTimer
			{
				get { return this.formTimer; }
			}

			public ViewMapHookDelegate ViewMapHook
			{
				set { }
			}

			protected override void OnPaint(PaintEventArgs e)
			{
				this.owner.PaintView(e);
			}

			protected override void OnSizeChanged(EventArgs e)
			{
				base.OnSizeChanged(e);
				ViewMap2D map = this.viewMap as ViewMap2D;
				if (map != null && this.ClientSize.Width > 0 && this.ClientSize.Height > 0)
				{
					map.OnSizeChanged(this, e);
				}
			}

			protected override void OnMouseDown(MouseEventArgs e)
			{
				base.OnMouseDown(e);
				this.owner.ForwardMouse(this, e, 0);
			}

			protected override void OnMouseMove(MouseEventArgs e)
			{
				base.OnMouseMove(e);
				this.owner.ForwardMouse(this, e, 1);
			}

			protected override void OnMouseUp(MouseEventArgs e)
			{
				base.OnMouseUp(e);
				this.owner.ForwardMouse(this, e, 2);
			}

			protected override void OnMouseWheel(MouseEventArgs e)
			{
				base.OnMouseWheel(e);
				this.owner.ForwardMouse(this, e, 3);
			}

			protected override void OnKeyDown(KeyEventArgs e)
			{
				base.OnKeyDown(e);
				this.owner.OnKeyDown(e);
			}

			protected override void OnKeyUp(KeyEventArgs e)
			{
				base.OnKeyUp(e);
				this.owner.OnKeyUp(e);
			}

			protected override void Dispose(bool disposing)
			{
				if (disposing)
				{
					this.formTimer.Dispose();
				}
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// The object the shown 2D objects belong to in the view manager.
		/// </summary>
		[Serializable]
		private class ViewContent : BaseObject
		{
			public ViewContent(Document doc)
				: base(doc)
			{
			}

			public ViewContent(ViewContent source)
				: base(source)
			{
			}
		}

		protected Document viewDocument;
		protected ViewManTopView viewMan;
		protected ViewMap2D viewMap;
		private ZoomControl zoomControl;
		private ViewContent content;
		private int updateLock;
		private bool allowZoom = true;
		private bool userInteraction;
		private bool drawGraphics = true;
		private bool hideLineWidth;
		private bool disablePainting;

		/// <summary>
		/// Raised once the view is set up (on load).
		/// </summary>
		public event EventHandler Loaded;

		/// <summary>
		/// Raised when the mouse goes down or moves in the view, before the view map handles it.
		/// </summary>
		public event MouseEventHandler ViewMap_MouseDown;
		public event MouseEventHandler ViewMap_MouseMove;

		/// <summary>
		/// Raised when the mouse goes up in the view, after the view map handled it.
		/// </summary>
		public event MouseEventHandler AfterViewMap_MouseUp;

		public View2DControl()
		{
			this.BackColor = Color.White;
		}

		#region properties

		/// <summary>
		/// The document of the view; the control makes its own when none is given.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Document Document
		{
			get
			{
				EnsureView();
				return this.viewDocument;
			}
			set
			{
				if (value == this.viewDocument)
				{
					return;
				}
				ReleaseView();
				this.viewDocument = value;
				EnsureView();
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ViewMap2D ViewMap
		{
			get
			{
				EnsureView();
				return this.viewMap;
			}
		}

		/// <summary>True when the mouse wheel zooms the view.</summary>
		[DefaultValue(true)]
		public bool AllowZoom
		{
			get { return this.allowZoom; }
			set { this.allowZoom = value; }
		}

		/// <summary>True when mouse clicks reach the view map (selecting, tools).</summary>
		[DefaultValue(false)]
		public bool UserInteraction
		{
			get { return this.userInteraction; }
			set { this.userInteraction = value; }
		}

		/// <summary>True when the 2D objects are drawn; false leaves the view empty.</summary>
		[DefaultValue(true)]
		public bool DrawGraphics
		{
			get { return this.drawGraphics; }
			set
			{
				this.drawGraphics = value;
				InvalidateView();
			}
		}

		/// <summary>True when lines are drawn without their width (as with the common setting off).</summary>
		[DefaultValue(false)]
		public bool HideLineWidth
		{
			get { return this.hideLineWidth; }
			set
			{
				this.hideLineWidth = value;
				InvalidateView();
			}
		}

		/// <summary>True while the view is not painted at all.</summary>
		[DefaultValue(false)]
		public bool DisablePainting
		{
			get { return this.disablePainting; }
			set
			{
				this.disablePainting = value;
				InvalidateView();
			}
		}

		#endregion

		#region view set-up

		/// <summary>
		/// Makes the document (when none was given), the top view manager and the view map.
		/// </summary>
		private void EnsureView()
		{
			if (this.viewMap != null || this.IsDisposed)
			{
				return;
			}
			BFoil foil = null;
			if (this.viewDocument == null)
			{
				// a document of the view's own, whose objects stand in its internal foil
				this.viewDocument = new Document();
				foil = new BFoilInternal(this.viewDocument, "Work", new WorkingPlane("Work"));
				this.viewDocument.AddFoil(foil, true);
			}
			this.zoomControl = new ZoomControl(this);
			this.zoomControl.ActiveFoil = foil;
			this.Controls.Add(this.zoomControl);
			this.viewMan = new ViewManTopView(this.viewDocument, null);
			this.viewMap = this.viewMan.CreateViewMap(this.zoomControl) as ViewMap2D;
			this.zoomControl.ViewMap = this.viewMap;
			this.viewDocument.AddViewMan(this.viewMan);
			this.content = new ViewContent(this.viewDocument);
			this.zoomControl.Show();
			if (this.viewMap != null)
			{
				this.viewMap.InitViewMap(new Vector3(-1.0, -1.0, 0.0), new Vector3(1.0, 1.0, 0.0));
			}
		}

		private void ReleaseView()
		{
			if (this.viewDocument != null && this.viewMan != null)
			{
				this.viewDocument.RemoveViewMan(this.viewMan);
			}
			if (this.zoomControl != null)
			{
				this.Controls.Remove(this.zoomControl);
				this.zoomControl.Dispose();
			}
			this.zoomControl = null;
			this.viewMap = null;
			this.viewMan = null;
			this.content = null;
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			EnsureView();
			if (this.Loaded != null)
			{
				this.Loaded(this, EventArgs.Empty);
			}
		}

		#endregion

		#region content

		/// <summary>
		/// Adds the objects to the view (copies of them).
		/// </summary>
		public void Add(V2DObjectList objects)
		{
			Add(objects, false, false);
		}

		/// <summary>
		/// Adds the objects to the view and draws it again.
		/// </summary>
		/// <param name="zoomAll">True to fit the view to all objects afterwards.</param>
		/// <param name="keepLinkedObjects">True to show the objects themselves, false to show copies.</param>
		public void Add(V2DObjectList objects, bool zoomAll, bool keepLinkedObjects)
		{
			if (objects == null)
			{
				return;
			}
			EnsureView();
			foreach (V2DObject v2dObject in objects)
			{
				if (v2dObject != null)
				{
					this.viewMan.InsertV2DObject(this.content, keepLinkedObjects ? v2dObject : (V2DObject)v2dObject.Clone());
				}
			}
			if (zoomAll)
			{
				ZoomAll();
			}
			else
			{
				InvalidateView();
			}
		}

		/// <summary>
		/// Adds one object itself (no copy) to the view and draws it again.
		/// </summary>
		/// <param name="zoomAll">True to fit the view to all objects afterwards.</param>
		public void Add(V2DObject v2dObject, bool zoomAll)
		{
			if (v2dObject == null)
			{
				return;
			}
			EnsureView();
			this.viewMan.InsertV2DObject(this.content, v2dObject);
			if (zoomAll)
			{
				ZoomAll();
			}
			else
			{
				InvalidateView();
			}
		}

		/// <summary>
		/// Inserts a document object into the view's document (without undo); the view shows its 2D
		/// representation.
		/// </summary>
		public void Insert(BaseObject baseObject)
		{
			if (baseObject == null)
			{
				return;
			}
			EnsureView();
			this.viewDocument.Insert(baseObject, this.zoomControl.ActiveFoil, Document.UndoMode.None);
			InvalidateView();
		}

		/// <summary>
		/// Adds one object to the view.
		/// </summary>
		public void Insert(V2DObject v2dObject)
		{
			if (v2dObject == null)
			{
				return;
			}
			EnsureView();
			this.viewMan.InsertV2DObject(this.content, v2dObject);
			InvalidateView();
		}

		/// <summary>
		/// Removes every object from the view.
		/// </summary>
		public void ClearView()
		{
			EnsureView();
			this.viewMan.RemoveBaseObject(this.content, false);
			InvalidateView();
		}

		/// <summary>
		/// Fits the view to all objects.
		/// </summary>
		public void ZoomAll()
		{
			EnsureView();
			if (this.viewMap != null)
			{
				this.viewMap.ShowAll();
			}
			InvalidateView();
		}

		/// <summary>
		/// Stops drawing until <see cref="EnableUpdate"/> (calls nest).
		/// </summary>
		public void DisableUpdate()
		{
			this.updateLock++;
		}

		/// <summary>
		/// The designer's initialization begins: the view is not redrawn until <see cref="EndInit"/>.
		/// </summary>
		public void BeginInit()
		{
			this.DisableUpdate();
		}

		/// <summary>
		/// The designer's initialization ends: the view is redrawn.
		/// </summary>
		public void EndInit()
		{
			this.EnableUpdate(true);
		}

		public void EnableUpdate()
		{
			this.EnableUpdate(true);
		}

		/// <summary>
		/// Ends a <see cref="DisableUpdate"/>; the view is redrawn at the last one only with
		/// invalidate (false: the caller redraws itself, e.g. by ZoomAll).
		/// </summary>
		public void EnableUpdate(bool invalidate)
		{
			if (this.updateLock > 0)
			{
				this.updateLock--;
			}
			if (this.updateLock == 0 && invalidate)
			{
				InvalidateView();
			}
		}

		/// <summary>
		/// An image of the view of the given size.
		/// </summary>
		public Image GetImage(int width, int height)
		{
			EnsureView();
			return this.viewMap != null ? this.viewMap.GetImage(width, height) : null;
		}

		private void InvalidateView()
		{
			if (this.zoomControl != null && this.updateLock == 0)
			{
				this.zoomControl.Invalidate();
			}
		}

		#endregion

		#region drawing and input

		private void PaintView(PaintEventArgs e)
		{
			if (this.disablePainting || this.updateLock > 0)
			{
				return;
			}
			if (!this.drawGraphics || this.viewMap == null)
			{
				e.Graphics.Clear(this.BackColor);
				return;
			}
			DrawToGraphics(e.Graphics, e.ClipRectangle);
		}

		/// <summary>
		/// Draws the view; derived controls may change the objects before.
		/// </summary>
		protected virtual void DrawToGraphics(Graphics g, Rectangle clipRectangle)
		{
			// the views draw line widths after the common setting; this view may hide them
			Torvolio.CyCore.Settings.CommonSettings common = Application.Settings.Common;
			bool showLineWidth = common.ShowLineWidth;
			if (this.hideLineWidth)
			{
				common.ShowLineWidth = false;
			}
			try
			{
				this.viewMap.OnPaint(this.zoomControl, new PaintEventArgs(g, clipRectangle));
			}
			finally
			{
				common.ShowLineWidth = showLineWidth;
			}
		}

		/// <param name="kind">0 down, 1 move, 2 up, 3 wheel</param>
		private void ForwardMouse(ZoomControl sender, MouseEventArgs e, int kind)
		{
			switch (kind)
			{
				case 0:
					OnMouseDown(e);
					ViewMap_MouseDown?.Invoke(sender, e);
					if (this.userInteraction && this.viewMap != null)
					{
						this.viewMap.OnMouseDown(sender, e);
					}
					break;
				case 1:
					OnMouseMove(e);
					ViewMap_MouseMove?.Invoke(sender, e);
					if (this.userInteraction && this.viewMap != null)
					{
						this.viewMap.OnMouseMove(sender, e);
					}
					break;
				case 2:
					OnMouseUp(e);
					if (this.userInteraction && this.viewMap != null)
					{
						this.viewMap.OnMouseUp(sender, e, null);
					}
					AfterViewMap_MouseUp?.Invoke(sender, e);
					break;
				default:
					OnMouseWheel(e);
					if (this.allowZoom && this.viewMap != null)
					{
						this.viewMap.OnMouseWheel(sender, e);
					}
					break;
			}
		}

		#endregion

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				ReleaseView();
			}
			base.Dispose(disposing);
		}
	}
}
