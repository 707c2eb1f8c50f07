/*
 * Lets the user draw a roof outline as a polygon with the inherited polygon tool, and creates a
 * roof from the drawn Poly when the tool finishes, whether through a transferred point, a key
 * press or a Finish call. Each path compares result kinds through ToolStack.Kind instead of exact
 * values and calls RoofToolUtil.CreateAndInsertRoof with the tool's roof properties on a finished
 * kind. The Finish and key paths clear the drawn points on abort.
 */
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.RoofConstruction
{
	
	/// <summary>
	/// Tool zum Einzeichnen eines Dachgrundrisses.
	/// </summary>
	public class RoofToolPoly : Torvolio.CyCore.Tools.ToolPolygon
	{
		/// <summary>
		/// Default roof properties for each roof drawn with this tool, set up as in the other roof
		/// tools.
		/// </summary>
		private RoofShapeProperties properties;

		public RoofToolPoly(Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode) : base(doc, foil, undoText, cursor, exclusiveMode, PolyType.Poly)
		{
			properties = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseRoofShape), 0) as RoofShapeProperties;
			if (properties == null)
				properties = new RoofShapeProperties();
			if (properties.Materials != null && properties.Materials.Count <= 0)
				properties.CreateDefaultMaterials();
			if (properties.Materials != null)
				properties.Materials.InstantiateVisuMaterials(true);
			// Without a cursor from the caller the tool makes its own default one.
			if(cursor == null) CreateDefaultCursor (true);
		}

		/// <summary>
		/// On a non-aborted finish whose result kind is Finished, builds the roof from the drawn
		/// polygon; on abort, empties the polygon and still returns the base result.
		/// </summary>
		public override Tool.Result Finish (bool aborted)
		{
			Tool.Result result = base.Finish(aborted);

			if(!aborted)
			{
				if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Finished))
					RoofToolUtil.CreateAndInsertRoof(this.document, this.foil, this.undoText, this.Poly, this.properties);
				return result;
			}
			else
				this.Poly.Points.Clear();
			
			return result;
		}

		/// <summary>
		/// Any result of the Finished kind from the base inserts the roof and is reported as plain
		/// Finished.
		/// </summary>
		protected override Tool.Result TransferPoint(Vector3 point)
		{
			Tool.Result res = base.TransferPoint (point);
			if(ToolStack.Kind(res) == ToolStack.Kind(Torvolio.CyCore.Tools.Tool.Result.Finished))
			{
				RoofToolUtil.CreateAndInsertRoof(this.document, this.foil, this.undoText, this.Poly, this.properties);
				return Tool.Result.Finished;
			}

			return res;
		}
		
		/// <summary>
		/// Keys that end drawing are handled by the base; a finished kind builds the roof, an
		/// aborted kind throws away the drawn points.
		/// </summary>
		public override Tool.Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			Tool.Result res = base.OnKeyDown (sender, e, viewMap);
			if (ToolStack.Kind(res) == ToolStack.Kind(Tool.Result.Finished))
			{
				RoofToolUtil.CreateAndInsertRoof(this.document, this.foil, this.undoText, this.Poly, this.properties);
			}
			else if (ToolStack.Kind(res) == ToolStack.Kind(Tool.Result.Aborted))
				this.Poly.Points.Clear();

			return res;
		}
	}
}
