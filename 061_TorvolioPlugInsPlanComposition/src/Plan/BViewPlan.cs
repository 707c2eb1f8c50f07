/*
 * Models a plan sheet as a 2D view object whose name and scale live in a ViewPlanProperties entry
 * and whose sheet size lives in a ViewPlanSheetProperties entry, both held in objectProps. When
 * inserted into a ViewManPlan, it replaces its default representation with a rectangular sheet
 * border scaled by the view manager. After applied data changes the scale, it pushes the new value
 * to the view manager and redraws every BPlanChild. After deserialization it reattaches callbacks
 * and recreates its window. As a snap target it offers its 2D outline for snapping inside.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;

using Torvolio.PlugIns.PlanComposition.PlanChild;
namespace Torvolio.PlugIns.PlanComposition.Plan
{
	#region - BViewPlan -

	[Serializable]
	public class BViewPlan : BView2D, ISnapable
	{
		#region Construction / Destruction

		public BViewPlan(IView view, Document doc, string name, WorkingPlane workingPlane, IList propsList)
			: 
			base(view, doc, name, workingPlane)
		{
			// Only BaseProperties entries registered for this exact type with subtype 0 are taken,
			// and each is added as a clone rather than as the list instance; all other items in
			// propsList are skipped.
			Type type = typeof(BViewPlan);
			foreach(object obj in propsList)
			{
				BaseProperties props = obj as BaseProperties;
				if(props!=null)
					if(props.BaseObjectType==type && props.BaseObjectSubType==0)
						objectProps.Add((BaseProperties) props.Clone());
			}
		}

		public BViewPlan(BViewPlan source)
			: base(source)
		{
		}

		#endregion

		#region - (De)serialization -

		protected BViewPlan(SerializationInfo info, StreamingContext context) :
			base(info, context)
		{
		}

		#endregion

		#region GetProps

		public ViewPlanProperties ViewProps
		{
			get
			{
				// Yields null when objectProps holds no ViewPlanProperties, so every caller below
				// checks for null.
				return objectProps.GetTypedObject(typeof(ViewPlanProperties)) as ViewPlanProperties;
			}
		}

		public virtual ViewPlanSheetProperties ViewSheetProps
		{
			get
			{
				return objectProps.GetTypedObject(typeof(ViewPlanSheetProperties)) as ViewPlanSheetProperties;
			}
		}

		/// <summary>
		/// Reads as an empty string when no view properties exist; the setter ignores null and does
		/// nothing without properties.
		/// </summary>
		public override string ViewName
		{
			get
			{
				ViewPlanProperties props = ViewProps;
				if(props!=null)
					return props.ObjectName;
				return "";
			}
			set
			{
				if(value==null)
					return;
				ViewPlanProperties props = ViewProps;
				if(props!=null)
					props.ObjectName = value;
			}
		}

		/// <summary>
		/// Unlike ViewName, both accessors throw instead of falling back when the view properties
		/// are missing.
		/// </summary>
		public override double Scale
		{
			get
			{
				ViewPlanProperties props = ViewProps;
				if(props!=null)
					return props.Scale;
				throw new BaseNullReferenceException("No View2DProperties-object found!");
			}
			set
			{
				ViewPlanProperties props = ViewProps;
				if(props!=null)
				   props.Scale = value;
				else
				   throw new BaseNullReferenceException("No View2DProperties-object found!");
			}
		}

		public double PlanWidth
		{
			get
			{
				double width = 0.0;
				ViewPlanSheetProperties props = ViewSheetProps;

				if(props!=null)
				{
					// Sheet size is in sheet units and is multiplied by the current scale, e.g.
					// width 420 at scale 0.5 gives 210; without sheet properties the result stays
					// 0.
					width = props.SheetSize.Width*Scale;
				}
				
				return width;
			}
		}

		public double PlanHeight
		{
			get
			{
				double height = 0.0;
				ViewPlanSheetProperties props = ViewSheetProps;

				if(props!=null)
				{
					height = props.SheetSize.Height*Scale;
				}
				
				return height;
			}
		}

		#endregion

		#region RemovePlanChilds

		/// <summary>
		/// Walks the list backwards because RemoveBaseObject shrinks it, which keeps the indices
		/// still to be visited valid. Each child's view object is removed from its document without
		/// undo before the child itself is removed. An exception ends the loop and is only logged,
		/// so later children may remain.
		/// </summary>
		internal virtual void RemovePlanChilds()
		{
			try
			{
				for(int i=this.BaseObjectList.Count-1; i>=0; i--)
				{
					BPlanChild bPlanChild = BaseObjectList[i] as BPlanChild;
					if(bPlanChild!=null)
					{
						BViewPlanChild bViewPlanChild = bPlanChild.ViewPlanChild;
						if(bViewPlanChild!=null)
						{
							bPlanChild.Document.Remove(bViewPlanChild, Document.UndoMode.NoUndo);
						}
						bPlanChild.Remove();
						RemoveBaseObject(bPlanChild);
					}
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, "RemovePlanChilds", exc);
			}
		}

		#endregion

		#region IsPale

		/// <summary>
		/// The plan is drawn normally only inside a ViewMapPlan whose active foil is this object;
		/// any other map, or no map, shows it pale.
		/// </summary>
		public override bool IsPale(IViewMap viewMap)
		{
			if(viewMap==null)
				return true;

			if(viewMap is ViewMapPlan==false)
				return true;

			if(this!=viewMap.ActiveFoil)
				return true;

			return false;
		}

		#endregion

		#region Clone

		/// <summary>
		/// Keeps the source's guid, unlike Clone, and strips the first view-visibility category
		/// entry and foil entry from the clone's properties, where present.
		/// </summary>
		public override object CloneUndo()
		{
			BViewPlan clone = new BViewPlan(this);
			ViewVisibilitySettings.CategoriesData viewVisibleCategories = clone.Properties.GetTypedObject(typeof(ViewVisibilitySettings.CategoriesData)) as ViewVisibilitySettings.CategoriesData;
			if(viewVisibleCategories!=null)
				clone.Properties.Remove(viewVisibleCategories);
			ViewVisibilitySettings.FoilsData viewVisibleFoils = clone.Properties.GetTypedObject(typeof(ViewVisibilitySettings.FoilsData)) as ViewVisibilitySettings.FoilsData;
			if(viewVisibleFoils!=null)
				clone.Properties.Remove(viewVisibleFoils);
			return clone;
		}

		public override object Clone()
		{
			return new BViewPlan(this) {objectGuid = Guid.NewGuid()};
		}

		#endregion

		#region OnDeserializationFinished

		/// <summary>
		/// Order matters: the view manager must be found via viewManGuid first, because its scale
		/// is copied into the properties and it is needed to recreate the view. A missing manager
		/// throws, and the exception is caught and logged, so no view is recreated. A form saved as
		/// invisible leaves its manager frozen.
		/// </summary>
		public override void OnDeserializationFinished()
		{
			try
			{
				ViewManPlan viewMan = objectDocument.ViewManContainer.GetByKey(viewManGuid) as ViewManPlan;
				if(viewMan==null)
					throw new SerializationException("No viewmanager deserialized!");

				viewMan.ViewMapCreator = new ViewManPlan.ViewMapCreationCallback(PlanComposition.CreateViewMapPlan);
				viewMan.FrozenStateChange = new ViewManPlan.FrozenStateChangeCallback(PlanComposition.FrozenStateChanged);

				ViewPlanProperties props = ViewProps;
				if(props!=null)
				{
					props.Scale = viewMan.Scale;
				}

				view = CyCore.Application.MDIParent.RecreateView(Document, viewMan, viewGuid, formProps, activeFoilGuid, this);

				Icon icon = ResourceHelper.LoadIcon("symPlanSmall", 16, 16);
				Form form = view.ViewMap.ViewForm as Form;
				if(form!=null)
				{
					if(icon!=null)
						form.Icon = icon;
					if(props!=null)
						form.Text = Document.DocumentName + Document.docNameViewNameSeperator + props.ObjectName;
				}

				if(formProps.Visible==false)
					viewMan.Freeze();

			}
			catch(Exception exc)
			{
				Logging.Log(this, "OnDeserializationFinished", exc);
			}
		}

		#endregion

		#region PreparePageDialog

		/// <summary>
		/// Both data and defaults handling are set so that an applied page applies to all data.
		/// </summary>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if(args==null)
				return null;

			args.PageDialog.Text = ResourceHelper.GetString("strBViewPlanTitle");

			IList pages = AddDialogPages(args);
			
			args.PageDialog.DataEventHandling = PageEventHandlingType.DataEventAppliesAll;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.DataEventAppliesAll;

			return pages;
		}

		#endregion

		#region OnAppliedData

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData (eventArgs);

			bool refresh = false;

			// A null argument forces a refresh; otherwise Data decides, and DataObjects are
			// scanned only when Data is null.
			if(eventArgs==null)
				refresh = true;
			else if(eventArgs.Data!=null)
			{
				if(eventArgs.Data is ViewPlanProperties)
					refresh = true;
			}
			else if(eventArgs.DataObjects!=null)
			{
				foreach(object o in eventArgs.DataObjects)
					if(o is ViewPlanProperties)
						refresh = true;
			}

			ViewPlanProperties props = ViewProps;
			bool isScaleChanged = false;
			if(refresh)
			{
				Form form = view.ViewMap.ViewForm as Form;
				if(form!=null)
				{
					form.Text = Document.DocumentName + Document.docNameViewNameSeperator + props.ObjectName;
				}

				ViewMan2D viewMan = view.ViewMap.ViewMan as ViewMan2D;
				// The scale is pushed only when it differs, e.g. properties 0.02 against a manager
				// at 0.01, and only then are the children redrawn.
				if(viewMan!=null && viewMan.Scale!=props.Scale)
				{
					viewMan.Scale = props.Scale;
					isScaleChanged = true;
				}
			}

			if(isScaleChanged)
			{
				// Aktualisierung der PlanChilds durchführen...
				foreach(IBaseObject _child in BaseObjectList)
				{
					BPlanChild child = _child as BPlanChild;
					if(child!=null)
					{
						// Children keep their corners; passing them back lets each one rebuild its
						// content at the new scale.
						child.UpdateContent(child.Corner1, child.Corner2, false);
					}
				}
			}
		}

		#endregion

		#region GetToolTipInfo

		public override ObjectToolTipInfo GetToolTipInfo()
		{
			return null;
		}

		#endregion

		#region Insert2DRep

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			base.Insert2DRep (viewMan);

			// Remove default object...

			ViewManPlan viewManPlan = viewMan as ViewManPlan;
			// Without a ViewManPlan or sheet properties, the default representation from the base
			// call is left in place.
			if(viewManPlan==null)
				return;

			ViewPlanSheetProperties sheetProps = ViewSheetProps;
			if(sheetProps==null)
				return;

			// Drops what the base call inserted so the sheet border below is this object's only
			// geometry.
			viewManPlan.RemoveBaseObject(this, false);

			if(sheetProps.ShowSheet)
			{
				SizeF size = sheetProps.SheetSize;
				// Falls back to default line properties when the sheet defines none.
				LineProperties lineProps = sheetProps.LineProps ?? LineProperties.Default;

				V2DObjectBehaviorFlags viewBehaviorFlags = V2DObjectBehaviorFlags.Visible|V2DObjectBehaviorFlags.None;

				// The border starts at the origin, e.g. a 297 x 210 sheet at scale 10 gives
				// corners (0,0), (2970,0), (2970,2100), (0,2100), joined v1-v2-v3-v4-v1 into a
				// closed rectangle.
				Vector3 v1 = new Vector3(0.0, 0.0, 0.0);
				Vector3 v2 = new Vector3(size.Width * viewMan.Scale, 0.0 , 0.0);
				Vector3 v3 = new Vector3(size.Width * viewMan.Scale, size.Height * viewMan.Scale, 0.0);
				Vector3 v4 = new Vector3(0.0, size.Height * viewMan.Scale, 0.0);

				viewManPlan.InsertLineSegment(this, v1, v2, lineProps, viewBehaviorFlags);
				viewManPlan.InsertLineSegment(this, v2, v3, lineProps, viewBehaviorFlags);
				viewManPlan.InsertLineSegment(this, v3, v4, lineProps, viewBehaviorFlags);
				viewManPlan.InsertLineSegment(this, v4, v1, lineProps, viewBehaviorFlags);
			}
		}

		#endregion

		#region OnCustomViewCreation

		public override void OnCustomViewCreation(IView newView)
		{
			base.OnCustomViewCreation (newView);

			// After the base handling, the border is rebuilt in the current view's plan manager,
			// if it has one.
			if(view.ViewMap!=null && view.ViewMap.ViewMan!=null)
			{
				ViewManPlan viewManPlan = view.ViewMap.ViewMan as ViewManPlan;
				if(viewManPlan!=null)
					Insert2DRep(viewManPlan);
			}
		}

		#endregion

		#region OnSerializing

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Before failing, any active plan child of the plan map reached through a composition
			// map's PlanChild is cleared. The type check is then repeated, and serialization is
			// refused if the map still isn't a plan map.
			if(view.ViewMap is ViewMapPlan==false || view.ViewMap.ViewMan is ViewManPlan==false)
			{
				// Füge den BViewPlanChilds Rechnung, die ev. auch von einem Spielfeld aus bearbeitet
				// werden.

				ViewMapComp viewMapDesign = view.ViewMap as ViewMapComp;
				if(viewMapDesign!=null && viewMapDesign.PlanChild!=null)
				{
					ViewMapPlan viewMapPlan = viewMapDesign.PlanChild.PlanViewMap;
					if(viewMapPlan!=null && viewMapPlan.ActivePlanChild!=null)
					{
						viewMapPlan.ActivePlanChild = null;
					}
				}

				if(view.ViewMap is ViewMapPlan==false || view.ViewMap.ViewMan is ViewManPlan==false)
					throw new BaseInvalidOperationException("Unexpected viewman-type encountered!");
			}

			base.GetObjectData (info, context);
		}

		#endregion

		#region SnapInterface Implemenation

		#region CheckValid

		/// <summary>
		/// Every other snap object is accepted.
		/// </summary>
		public bool CheckValid(ISnapable otherSnabObject)
		{
			return true;
		}

		#endregion

		#region SnapOptions

		public SnapOptions SnapOptions
		{
			get
			{
				// Snapping is offered inside the sheet outline; no restricted directions or
				// included snap types are supplied, and both of those return null.
				return SnapOptions.SnapInside;
			}
		}

		#endregion

		#region RestrictedDirs

		public Vector3List RestrictedDirs
		{
			get
			{
				return null;
			}
		}

		#endregion

		#region GetSnapGeo

		public IGeo3D GetSnapGeo(ViewMan viewMan = null)
		{
			// Returns null for any manager that is not 2D, including the default null.
			if(viewMan is ViewMan2D==false)
				return null;

			// Any order possible, Drawing should be flat...
			return new Poly3(GetPoly2D((ViewMan2D)viewMan));
		}

		#endregion

		#region IncludeSnapTypes

		public List<Type> IncludeSnapTypes
		{
			get
			{
				return null;
			}
		}

		#endregion

		#endregion
	}

	#endregion
}
