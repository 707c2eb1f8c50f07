using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyCore;


namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// Base of the document views that the main window opens as MDI children (View2D, View3D):
	/// a form that is a view (IView) of a document. It keeps the view's key, its document, its view
	/// map and the placement of the form (given back when the view is recreated from a saved
	/// document); the derived view creates its view map and hands it in with SetViewMap.
	/// </summary>
	public class MDIChild : Form, IView
	{
		private readonly Guid viewGuid;
		private Document document;
		private readonly ICyPersistFormProps formProps;
		private readonly Timer formTimer = new Timer();
		private ViewMapHookDelegate viewMapHook;

		/// <summary>
		/// The view map of this view; null before SetViewMap and after the view is closed.
		/// </summary>
		protected ViewMapGeo viewMap;

		/// <summary>
		/// For the designer only.
		/// </summary>
		protected MDIChild() : this(null, null, Guid.Empty, null)
		{
		}

		/// <summary>
		/// A view of <paramref name="document"/> in the main window <paramref name="mdiParent"/>
		/// (none: a free form). An empty key gives the view a new one; saved form properties put the
		/// form where it was.
		/// </summary>
		public MDIChild(Form mdiParent, Document document, Guid key, CyFormProps formProps)
		{
			if (mdiParent != null)
				MdiParent = mdiParent;
			this.document = document;
			this.viewGuid = key == Guid.Empty ? Guid.NewGuid() : key;
			this.formProps = new CyPersistFormProps(this, CyPersistFormProps.PersistType.Extended, mdiParent,
				SystemInformation.VirtualScreen, false, null);
			if (formProps != null)
				this.formProps.FormProps = formProps;
		}

		/// <summary>
		/// Binds the view to its view map.
		/// </summary>
		protected void SetViewMap(ViewMapGeo viewMap)
		{
			this.viewMap = viewMap;
		}

		public Guid ViewGuid
		{
			get { return viewGuid; }
		}

		/// <summary>
		/// Views that show the model graphically (2D, 3D) answer true.
		/// </summary>
		public virtual bool IsGraphicView
		{
			get { return false; }
		}

		public Document Document
		{
			get { return document; }
			set { document = value; }
		}

		public BFoil ActiveFoil
		{
			get { return viewMap != null ? viewMap.ActiveFoil : null; }
			set
			{
				if (viewMap != null)
					viewMap.ActiveFoil = value;
			}
		}

		public ViewMapGeo ViewMap
		{
			get { return viewMap; }
		}

		IViewMap IView.ViewMap
		{
			get { return viewMapHook != null ? viewMapHook() : viewMap; }
			set { viewMap = (ViewMapGeo)value; }
		}

		/// <summary>
		/// The view's name is its window title (the document name, the separator and the view's title).
		/// </summary>
		public string ViewName
		{
			get { return Text; }
			set { Text = value; }
		}

		/// <summary>
		/// The view's own title: the window text without the leading document name and separator.
		/// </summary>
		public string GetViewTitle()
		{
			string title = Text ?? string.Empty;
			int index = title.IndexOf(Torvolio.CyCore.Document.docNameViewNameSeperator);
			return index < 0 ? title : title.Substring(index + Torvolio.CyCore.Document.docNameViewNameSeperator.Length);
		}

		public ICyPersistFormProps FormProps
		{
			get { return formProps; }
		}

		/// <summary>
		/// The timer the view map starts to tell a double click from two single clicks.
		/// </summary>
		public Timer FormTimer
		{
			get { return formTimer; }
		}

		/// <summary>
		/// While set, IView.ViewMap answers the view map that the hook gives.
		/// </summary>
		public ViewMapHookDelegate ViewMapHook
		{
			set { viewMapHook = value; }
		}

		/// <summary>
		/// The main window's children pass their closing to the application, which may keep the view open
		/// (a view with objects, the save question of the document's last view).
		/// </summary>
		protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			base.OnClosing(e);
			if (!e.Cancel)
				Torvolio.CyCore.Application.OnMdiChildClosing(this, e);
		}

		/// <summary>
		/// A closed view leaves its document; the document's last view closes the document.
		/// </summary>
		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed(e);
			if (document != null)
				Torvolio.CyCore.Application.OnMdiChildClosed(this);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				formTimer.Dispose();
			base.Dispose(disposing);
		}
	}
}
