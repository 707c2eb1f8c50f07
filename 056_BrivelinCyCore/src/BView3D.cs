using System;
using System.Collections;
using System.Runtime.Serialization;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Views;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The foil of a 3D view. Besides its <see cref="View3DProperties"/> it keeps the settings the
	/// view was given (display and background, sun and moon, raytracing, walkthrough) in its
	/// properties list, so they are saved with the document and apply again when it is opened.
	/// </summary>
	[Serializable]
	public class BView3D : BView
	{
		public BView3D(IView view, Document doc, string name, WorkingPlane workingPlane)
			: base(view, doc, name, workingPlane)
		{
		}

		/// <param name="propsList">The properties of the view (view, visualisation, snap, sun, raytrace and walkthrough settings).</param>
		public BView3D(IView view, Document doc, string name, WorkingPlane workingPlane, IList propsList)
			: base(view, doc, name, workingPlane)
		{
			if (propsList != null)
			{
				foreach (object props in propsList)
				{
					BaseProperties baseProps = props as BaseProperties;
					if (baseProps == null)
					{
						continue;
					}
					// The application-wide settings are copied: the view changes its own.
					this.objectProps.Add(baseProps is View3DProperties ? baseProps : (BaseProperties)baseProps.Clone());
				}
			}
		}

		public BView3D(BView3D source)
			: base(source)
		{
		}

		protected BView3D(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		private T GetProps<T>() where T : BaseProperties
		{
			foreach (BaseProperties props in this.objectProps)
			{
				T found = props as T;
				if (found != null)
				{
					return found;
				}
			}
			return null;
		}

		public View3DProperties ViewProps
		{
			get { return GetProps<View3DProperties>(); }
		}

		/// <summary>
		/// The display and background settings of the view.
		/// </summary>
		public ViewSettings VisuProps
		{
			get { return GetProps<ViewSettings>(); }
		}

		public Snap3dSettings SnapProps
		{
			get { return GetProps<Snap3dSettings>(); }
		}

		public SunAndMoonData SunAndMoonProps
		{
			get { return GetProps<SunAndMoonData>(); }
		}

		public RaytraceSettings RaytraceProps
		{
			get { return GetProps<RaytraceSettings>(); }
		}

		public WalkthroughSettings WalkthroughProps
		{
			get { return GetProps<WalkthroughSettings>(); }
		}

		public override string ViewName
		{
			get
			{
				View3DProperties viewProps = this.ViewProps;
				if (viewProps != null && !string.IsNullOrEmpty(viewProps.ObjectName))
				{
					return viewProps.ObjectName;
				}
				return base.ViewName;
			}
			set
			{
				base.ViewName = value;
				View3DProperties viewProps = this.ViewProps;
				if (viewProps != null)
				{
					viewProps.ObjectName = value;
				}
			}
		}

		/// <summary>
		/// Once the document is loaded and the view is open again, its saved settings apply to it.
		/// </summary>
		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
			ApplyToView();
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			ApplyToView();
		}

		private void ApplyToView()
		{
			if (this.View == null)
			{
				return;
			}
			ViewMap3D viewMap = this.View.ViewMap as ViewMap3D;
			if (viewMap == null)
			{
				return;
			}
			if (this.VisuProps != null)
			{
				this.VisuProps.ApplyToViewMap(viewMap);
			}
			if (this.SnapProps != null)
			{
				this.SnapProps.ApplyToViewMap(viewMap);
			}
			if (this.SunAndMoonProps != null)
			{
				this.SunAndMoonProps.ApplyToViewMap(viewMap);
			}
		}
	}
}
