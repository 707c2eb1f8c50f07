using System;
using System.Collections;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyCore.Views;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The foil of a 2D view (plan, section, graphics view). Its view properties
	/// (<see cref="View2DProperties"/>) are kept in the object's properties list and saved with
	/// the document.
	/// </summary>
	[Serializable]
	public class BView2D : BView
	{
		private ViewMap2D.CoordTrans persistentCoordTrans = ViewMap2D.CoordTrans.Empty;

		public BView2D(IView view, Document doc, string name, WorkingPlane workingPlane)
			: base(view, doc, name, workingPlane)
		{
		}

		/// <param name="propsList">The properties of the view; a <see cref="View2DProperties"/> among them.</param>
		public BView2D(IView view, Document doc, string name, WorkingPlane workingPlane, IList propsList)
			: base(view, doc, name, workingPlane)
		{
			if (propsList != null)
			{
				foreach (object props in propsList)
				{
					BaseProperties baseProps = props as BaseProperties;
					if (baseProps != null)
					{
						this.objectProps.Add(baseProps);
					}
				}
			}
		}

		public BView2D(BView2D source)
			: base(source)
		{
		}

		protected BView2D(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.persistentCoordTrans = (ViewMap2D.CoordTrans)info.GetValue("PersistentCoordTrans", typeof(ViewMap2D.CoordTrans));
		}

		/// <summary>
		/// After loading, the foil's 2D view opens again with its view manager, id, active foil and placement
		/// (its subclasses then set up their own window).
		/// </summary>
		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
			ViewMan2D viewMan = this.objectDocument != null ? this.objectDocument.ViewManContainer.GetByKey(this.viewManGuid) as ViewMan2D : null;
			if (this.view == null && viewMan != null)
				this.view = Application.MDIParent.RecreateView(this.objectDocument, viewMan, this.viewGuid, this.formProps, this.activeFoilGuid, this);
		}

		/// <summary>
		/// The zoom and scroll position the view had when the document was saved (Empty for a view
		/// never saved); the view opens with it again.
		/// </summary>
		public ViewMap2D.CoordTrans PersistentCoordTrans
		{
			get { return this.persistentCoordTrans; }
			set { this.persistentCoordTrans = value; }
		}

		/// <summary>
		/// The view properties of the foil; null when the foil holds none.
		/// </summary>
		public View2DProperties ViewProps
		{
			get
			{
				foreach (BaseProperties props in this.objectProps)
				{
					View2DProperties viewProps = props as View2DProperties;
					if (viewProps != null)
					{
						return viewProps;
					}
				}
				return null;
			}
		}

		/// <summary>
		/// True for the foil of a section view.
		/// </summary>
		public bool IsSectionView
		{
			get
			{
				View2DProperties viewProps = this.ViewProps;
				if (viewProps != null)
				{
					return viewProps.SectionView;
				}
				return this.View != null && this.View.ViewMap != null && this.View.ViewMap.ViewMan is ViewManSection;
			}
		}

		/// <summary>
		/// The scale of the view (1:Scale); 100 while the foil holds no view properties.
		/// </summary>
		public virtual double Scale
		{
			get
			{
				View2DProperties viewProps = this.ViewProps;
				return viewProps != null ? viewProps.Scale : 100.0;
			}
			set
			{
				View2DProperties viewProps = this.ViewProps;
				if (viewProps != null)
				{
					viewProps.Scale = value;
				}
			}
		}

		/// <summary>
		/// The name shown for the view: the name the user gave it in its properties.
		/// </summary>
		public override string ViewName
		{
			get
			{
				View2DProperties viewProps = this.ViewProps;
				if (viewProps != null && !string.IsNullOrEmpty(viewProps.ObjectName))
				{
					return viewProps.ObjectName;
				}
				return base.ViewName;
			}
			set
			{
				base.ViewName = value;
				View2DProperties viewProps = this.ViewProps;
				if (viewProps != null)
				{
					viewProps.ObjectName = value;
				}
			}
		}

		/// <summary>
		/// After the user changed the view properties, the view manager takes the new scale and the
		/// view is drawn again.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			View2DProperties viewProps = this.ViewProps;
			if (viewProps == null || this.View == null || this.View.ViewMap == null)
			{
				return;
			}
			ViewMan2D viewMan = this.View.ViewMap.ViewMan as ViewMan2D;
			if (viewMan != null && viewProps.Scale > 0.0 && viewMan.Scale != viewProps.Scale)
			{
				viewMan.Scale = viewProps.Scale;
			}
		}
	
		/// <summary>
		/// Saves the present zoom and scroll position of the open view with the foil.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			ViewMap2D viewMap = this.View != null ? this.View.ViewMap as ViewMap2D : null;
			if (viewMap != null)
			{
				this.persistentCoordTrans = viewMap.CoordinateTransformation;
			}
			info.AddValue("PersistentCoordTrans", this.persistentCoordTrans);
		}
	}
}
