using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;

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
		protected IView view;
		private string viewName;

		/// <summary>
		/// What the foil saves of its view, so that a subclass can open the view again after loading
		/// (IMDIParent.RecreateView): the view's id, its view manager, its active foil and its window
		/// placement (taken from the view when the foil is saved).
		/// </summary>
		protected Guid viewGuid;
		protected Guid viewManGuid;
		protected Guid activeFoilGuid;
		protected CyFormProps formProps;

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
			// Files written before the foil saved its view hold none of these entries.
			foreach (SerializationEntry entry in info)
			{
				switch (entry.Name)
				{
					case "ViewGuid": this.viewGuid = (Guid)entry.Value; break;
					case "ViewManGuid": this.viewManGuid = (Guid)entry.Value; break;
					case "ActiveFoilGuid": this.activeFoilGuid = (Guid)entry.Value; break;
					case "FormProps": this.formProps = entry.Value as CyFormProps; break;
				}
			}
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
		/// A custom view was made for the foil (DocumentManager.NewCustomView): the foil is that view's foil.
		/// </summary>
		public override void OnCustomViewCreation(IView view)
		{
			base.OnCustomViewCreation(view);
			this.view = view;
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
			if (this.view != null)
			{
				this.viewGuid = this.view.ViewGuid;
				if (this.view.FormProps != null)
				{
					this.formProps = this.view.FormProps.FormProps;
				}
				if (this.view.ViewMap != null)
				{
					if (this.view.ViewMap.ViewMan != null)
					{
						this.viewManGuid = this.view.ViewMap.ViewMan.ViewManGuid;
					}
					if (this.view.ViewMap.ActiveFoil != null)
					{
						this.activeFoilGuid = this.view.ViewMap.ActiveFoil.ObjectGuid;
					}
				}
			}
			info.AddValue("ViewGuid", this.viewGuid);
			info.AddValue("ViewManGuid", this.viewManGuid);
			info.AddValue("ActiveFoilGuid", this.activeFoilGuid);
			info.AddValue("FormProps", this.formProps, typeof(CyFormProps));
		}
	}
}
