/*
 * A drawing tool that gathers a polygon outline and turns it into an estate. Whenever the base
 * ToolPolygon reports completion, whether from a point, from a key or from a Finish that was not
 * aborted, the outline becomes a BEstate, which is inserted into the document as one undoable
 * step. The estate is built with the application-wide base property list for BEstate. Afterwards
 * the points are cleared, so the tool can start the next outline.
 */
using System;
using System.Text;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Windows.Forms;

namespace Torvolio.Plugins.Terrain
{
	public class EstateToolPolygon : ToolPolygon
	{
		#region Fields (1) 

		/// <summary>
		/// The constructor replaces this initial collection with the shared list that is found for
		/// BEstate.
		/// </summary>
		private readonly BasePropertiesCollList	propList = new BasePropertiesCollection();

		#endregion Fields 

		#region Constructors (1) 

		public EstateToolPolygon (Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode)
			: base (doc, foil, undoText, cursor, exclusiveMode, ToolPolygon.PolyType.Polygon)
		{
			propList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList (typeof (BEstate), 0);
			
			if (cursor == null)
			{
				// Without a given cursor, the tool creates its default cursor.
				CreateDefaultCursor (true);
			}
		}

		#endregion Constructors 

		#region Methods (4) 

		// Private Methods (1) 

		private void ConstructEstate()
		{
			// Duplicate points are removed before the outline is handed to the estate.
			Poly.RemoveDuplicates();

			BEnvironment env = AECManager.GetEnvironment (document);
			// The last argument is false here; the spline tool passes true.
			var est = new BEstate (document, Poly, propList, false);
			est.Props.ObjectName = ResourceHelper.GetString ("strDefaultEstateName");
			est.ConstructSolidGeometry();

			// The estate goes on the tool's foil when the terrain foil's BaseObjectList contains
			// that foil; otherwise it goes on the terrain foil itself.
			BFoil foil = env.Terrain.TerrainObject.Foil.BaseObjectList.Contains (Foil) ? Foil : env.Terrain.TerrainObject.Foil;
			document.Insert (est, foil, ResourceHelper.GetString ("strInsertEstate"));
			// Clearing the outline lets the next click begin a new estate.
			Poly.Points.Clear();
		}

		// Public Methods (3) 

		public override Tool.Result Finish(bool aborted)
		{
			// The base Finish always runs first. When the tool is not aborted, its result is
			// dropped and OK is returned after the estate is built.
			Tool.Result res = base.Finish (aborted);
			if (!aborted)
			{
				ConstructEstate();
				return Result.OK;
			}
			return res;
		}

		public override Tool.Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnKeyDown (sender, e, viewMap);
			// Results are compared by their ToolStack kind, not by their exact value.
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Completed))
			{
				ConstructEstate();
				return Result.OK;
			}
			return result;
		}

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			Tool.Result result = base.TransferPoint (point);
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Completed))
			{
				ConstructEstate();
				return Result.OK;
			}
			return result;
		}

		#endregion Methods 
	}
}
