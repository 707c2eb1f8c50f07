using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The view manager of a front (elevation) view of an object, e.g. of a facade wall. It shows
	/// only the objects that can be drawn in front view (<see cref="IFrontViewRepresentable"/>)
	/// and whose view foil is the foil of one of its views: their drawings
	/// (<see cref="IFrontViewRepresentable.GetDisplayList"/>) in the front plane (x along the
	/// front, y up) and their measures.
	/// </summary>
	[Serializable]
	public class ViewManFrontView : ViewMan2D
	{
		public ViewManFrontView(Document doc)
			: base(doc, new Matrix4())
		{
		}

		public ViewManFrontView(ViewManFrontView source)
			: base(source)
		{
		}

		protected ViewManFrontView(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override IViewMap CreateViewMap(IView view)
		{
			if (view == null)
			{
				throw new BaseArgumentNullException("view");
			}
			return new FrontViewMap2D(view, this);
		}

		/// <summary>
		/// Only objects drawn in front view whose view foil one of the views shows.
		/// </summary>
		public override bool IsObjectVisible(BaseObject baseObject)
		{
			IFrontViewRepresentable frontView = baseObject as IFrontViewRepresentable;
			if (frontView == null || frontView.ViewFoil == null)
			{
				return false;
			}
			foreach (IViewMap viewMap in this.ToArray())
			{
				if (viewMap.ViewFoil == frontView.ViewFoil)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Inserts the drawings and measures of the object's front view, owned by its
		/// <see cref="IFrontViewRepresentable.InsertionObject"/> (the object itself when it names
		/// none).
		/// </summary>
		public override void InsertRepresentation(BaseObject baseObject)
		{
			if (!this.IsObjectVisible(baseObject))
			{
				return;
			}
			IFrontViewRepresentable frontView = (IFrontViewRepresentable)baseObject;
			BaseObject owner = frontView.InsertionObject ?? baseObject;
			foreach (FrontViewDisplayItem item in frontView.GetDisplayList(this))
			{
				if (item.DisplayObject == null)
				{
					continue;
				}
				item.DisplayObject.Selectable = item.Selectable;
				this.InsertV2DObject(owner, item.DisplayObject);
			}
			foreach (MeasureDisplayItem measure in frontView.MeasureDisplayList)
			{
				this.InsertV2DObjectList(owner, measure.CreateV2DObjects());
			}
		}

		public override object Clone()
		{
			ViewManFrontView dup = new ViewManFrontView(this);
			dup.viewManGuid = Guid.NewGuid();
			return dup;
		}
	}
}
