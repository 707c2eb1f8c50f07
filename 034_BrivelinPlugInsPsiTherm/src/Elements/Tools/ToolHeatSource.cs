/*
 * Lets the user draw closed polygons that become heat source elements, one after another, without
 * leaving the tool. A polygon can be completed by a point transfer, a key press or Finish. Each of
 * these three paths calls CreateArea and then returns GoOn instead of Done, so the tool stays
 * active. CreateArea inserts the element, links it to the foil's detail and always empties the
 * shared poly for the next outline.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Draws a heat source as closed polygon into the detail of the foil, with the registered
	/// heat source properties.
	/// </summary>
	public class ToolHeatSource : ToolPolygon
	{
		public ToolHeatSource(Document doc, BFoil foil, string undoText)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable, PolyType.Closed)
		{
			CreateDefaultCursor(false);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			// A completed polygon becomes an area, and GoOn keeps the tool open for the next
			// outline.
			if (result == Result.Done)
			{
				CreateArea();
				return Result.GoOn;
			}
			return result;
		}

		public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnKeyDown(sender, e, viewMap);
			// Finishing by key only creates an area once the polygon holds at least
			// MinimumPointCount points.
			if (result == Result.Done && poly.PointCount >= MinimumPointCount)
			{
				CreateArea();
				return Result.GoOn;
			}
			return result;
		}

		public override Result Finish(bool aborted)
		{
			Result result = base.Finish(aborted);
			// An aborted Finish discards the polygon instead of inserting it.
			if (!aborted && result == Result.Done)
			{
				CreateArea();
				return Result.GoOn;
			}
			return result;
		}

		/// <summary>Inserts the closed polygon drawn as the tool's element (a heat source here).</summary>
		protected virtual void CreateArea()
		{
			try
			{
				// Fewer than three points enclose no area; the finally block still clears the
				// points.
				if (poly.PointCount < 3)
					return;
				PsiDetailElement detail = PsiDetailElement.Find(Foil);
				HeatSourceProperties props = Application.BaseProps.FindBaseProperties(typeof(HeatSourceElement), 0, typeof(HeatSourceProperties)) as HeatSourceProperties;
				if (props == null)
					props = new HeatSourceProperties(typeof(HeatSourceElement), 0);
				Filled2DProperties props2D = Application.BaseProps.FindBaseProperties(typeof(HeatSourceElement), 0, typeof(Filled2DProperties)) as Filled2DProperties;
				if (props2D == null)
					props2D = new Filled2DProperties(typeof(HeatSourceElement), 0, Filled2DType.Poly);
				Poly3 outline = new Poly3(poly);
				// Repeated points, such as a closing pick on the start point, are removed from the
				// outline before it is stored.
				outline.RemoveDuplicates();
				HeatSourceElement element = new HeatSourceElement(document, true, outline, props2D, props);
				document.Insert(element, Foil, undoText);
				if (detail != null)
					detail.AddReferenceToSuperelement(element);
			}
			catch (Exception ex)
			{
				Torvolio.PrilaZo.Logging.Log(this, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
			}
			finally
			{
				// Clearing in finally starts the next polygon empty, even after an early return or
				// an exception.
				poly.Points.Clear();
			}
		}
	}
}
