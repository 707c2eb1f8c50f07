using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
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
		/// <summary>
		/// The length of the extension lines beyond the measure line (front plane units).
		/// </summary>
		private const double MeasureOverhang = 0.05;

		/// <summary>
		/// The height of the measure texts (front plane units).
		/// </summary>
		private const double MeasureTextHeight = 0.1;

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
				this.InsertMeasure(owner, measure);
			}
		}

		/// <summary>
		/// The measure line beside the measured way with its extension lines and the length in
		/// its middle (written as the single measures write it).
		/// </summary>
		private void InsertMeasure(BaseObject owner, MeasureDisplayItem measure)
		{
			Vector2 way = measure.End - measure.Start;
			double length = way.Length;
			if (Util.NearZero(length))
			{
				return;
			}
			Vector2 left = new Vector2(-way.y / length, way.x / length);
			Vector2 start = measure.Start + measure.Offset * left;
			Vector2 end = measure.End + measure.Offset * left;
			double side = measure.Offset < 0.0 ? -1.0 : 1.0;
			LineProperties lineProps = new LineProperties();
			V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.Visible;

			this.InsertLineSegment(owner, start, end, lineProps, flags);
			this.InsertLineSegment(owner, measure.Start, start + side * MeasureOverhang * left, lineProps, flags);
			this.InsertLineSegment(owner, measure.End, end + side * MeasureOverhang * left, lineProps, flags);

			MeasureProperties props = Application.BaseProps.FindBaseProperties(typeof(BMeasure), (int)MeasureType.Single) as MeasureProperties;
			string text = props != null ? props.GetFormatedText(length) : Util.Round(length, 3).ToString();
			Vector2 middle = (start + end) * 0.5;
			this.InsertText(owner, new Vector3(middle.x, middle.y, 0.0), text, SystemFonts.DefaultFont, MeasureTextHeight, 0.0,
				Math.Atan2(way.y, way.x), Color.Black, 1, flags);
		}

		public override object Clone()
		{
			ViewManFrontView dup = new ViewManFrontView(this);
			dup.viewManGuid = Guid.NewGuid();
			return dup;
		}
	}
}
