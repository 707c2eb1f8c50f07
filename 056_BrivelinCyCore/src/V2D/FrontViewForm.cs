using System.Collections.Generic;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A 2D view control showing the front (elevation) view of objects outside a document window,
	/// e.g. a facade in a dialog page or in the picture of a report: the drawings and measures of
	/// the inserted objects (<see cref="IFrontViewRepresentable"/>).
	/// </summary>
	public class FrontViewForm : View2DControl
	{
		/// <summary>
		/// The name of the view.
		/// </summary>
		public string ViewName { get; set; }

		/// <summary>
		/// Adds the front views of the objects (their drawings themselves and their measures) and
		/// draws the view again.
		/// </summary>
		/// <param name="zoomAll">True to fit the view to all objects afterwards.</param>
		public void Insert(IEnumerable<IFrontViewRepresentable> frontViews, bool zoomAll)
		{
			if (frontViews == null)
			{
				return;
			}
			this.DisableUpdate();
			try
			{
				foreach (IFrontViewRepresentable frontView in frontViews)
				{
					if (frontView == null)
					{
						continue;
					}
					foreach (FrontViewDisplayItem item in frontView.GetDisplayList(null))
					{
						if (item.DisplayObject != null)
						{
							item.DisplayObject.Selectable = item.Selectable;
							this.Add(item.DisplayObject, false);
						}
					}
					foreach (MeasureDisplayItem measure in frontView.MeasureDisplayList)
					{
						this.Add(measure.CreateV2DObjects(), false, true);
					}
				}
			}
			finally
			{
				this.EnableUpdate(!zoomAll);
			}
			if (zoomAll)
			{
				this.ZoomAll();
			}
		}
	}
}
