using System;
using System.Drawing;
using System.Runtime.Serialization;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The foil of one view: it holds the objects that belong to that view only (view-specific
	/// measures, texts, frames) and knows the view it belongs to.
	/// </summary>
	[Serializable]
	public class BView : BFoil
	{
		[NonSerialized]
		private IView view;
		private string viewName;

		public BView(IView view, Document doc, string name, WorkingPlane workingPlane)
			: base(doc, name, workingPlane, false)
		{
			this.view = view;
			this.viewName = name;
		}

		public BView(BView source)
			: base(source)
		{
			this.view = source.view;
			this.viewName = source.viewName;
		}

		protected BView(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.viewName = info.GetString("ViewName");
		}

		/// <summary>
		/// The view the foil belongs to; set again when the view is opened after loading.
		/// </summary>
		public IView View
		{
			get { return this.view; }
			set { this.view = value; }
		}

		public virtual string ViewName
		{
			get { return this.viewName; }
			set { this.viewName = value; }
		}

		/// <summary>
		/// Whether the foil's objects show in the views of the view manager: only in its own view.
		/// </summary>
		public virtual bool IsVisibleIn(ViewMan viewMan)
		{
			return this.view != null && this.view.ViewMap != null && this.view.ViewMap.ViewMan == viewMan;
		}

		/// <summary>
		/// The image of the foil in the project tree; null for the default one.
		/// </summary>
		public virtual Image CreateTreeImage()
		{
			return null;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("ViewName", this.viewName);
		}
	}
}
