/*
 * Collects polygon points and turns them into a filled polygon object in the document each time
 * the base polygon tool reports completion. Completion can arrive through a key, through Finish or
 * through a transferred point. All three paths insert the polygon, clear the point list and return
 * Wait, so the tool stays active for the next polygon. Fill settings come from the application's
 * stored properties for polygons, or else a default of outline and filled.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.Graphics2D
{
	public class PolyTool : ToolPolygon
	{
		private readonly Filled2DProperties filledProps;

		public PolyTool(Document doc, BFoil foil, string undoText, PolyType polyType)
			: base(doc, foil, undoText, null, ExclusiveMode.None, polyType)
		{
			restrictToWorkingPlane = false;
			filledProps = (Filled2DProperties)Application.BaseProps.FindBaseProperties(typeof(BasePoly), 0);
			if (filledProps == null) filledProps = new Filled2DProperties(typeof(BasePoly), 0, Filled2DType.OutlineAndFilled);
			CreateDefaultCursor(false);
		}

		/// <summary>
		/// A new list is built on each call, but it holds the same filledProps instance that
		/// InsertPoly uses, so edits to it change the fill of later polygons.
		/// </summary>
		public override BasePropertiesCollList Properties
		{
			get
			{
				BasePropertiesCollList props = new BasePropertiesCollList();
				props.Add(filledProps);
				return props;
			}
		}

		public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnKeyDown(sender, e, viewMap);
			// Results are compared by kind, so any completed variant triggers insertion.
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Completed))
			{
				InsertPoly();
				Poly.Points.Clear();
				return Result.Wait;
			}
			return result;
		}

		public override Result Finish(bool aborted)
		{
			Result result = base.Finish(aborted);
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Completed))
			{
				InsertPoly();
				Poly.Points.Clear();
				result = Result.Wait;
			}
			return result;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint (point);
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Completed))
			{
				InsertPoly();
				Poly.Points.Clear();
				result = Result.Wait;
			}
			return result;
		}

		private void InsertPoly()
		{
			// create a poly and store it in the current foil
			bool preferViewSpecific = false;
			ViewMan2D v2dMan = startViewMap.ViewMan as ViewMan2D;
			if (v2dMan != null) preferViewSpecific = v2dMan.PrefersViewSpecific;
			// Three or more points whose last point nearly repeats the first are closed, e.g.
			// (0,0), (4,0), (4,3), (0,0); two points or fewer stay open.
			if (!Poly.Closed)	// it needn't be closed
			{
				if (Poly.Points.Count > 2 && Poly.Points[0].NearEqual(Poly.Points[Poly.PointCount - 1]))
					Poly.Closed = true;
			}
			BasePoly basePoly = new BasePoly(document, preferViewSpecific, Poly, filledProps);
			// View-specific polygons go only into the view where drawing started; others go into
			// the tool's foil.
			if (basePoly.IsViewSpecific)
			{
				document.InsertExclusively(basePoly, startViewMap, undoText);
			}
			else
			{
				document.Insert(basePoly, foil, undoText);
			}
		}
	}
}
