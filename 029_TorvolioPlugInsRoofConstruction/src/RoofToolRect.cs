/*
 * Lets the user draw a roof outline as an axis-aligned rectangle from two diagonal points with the
 * inherited two-point rectangle tool. On finishing, it builds a closed four-corner Poly3 from
 * those points and passes it with the tool's roof properties to RoofToolUtil.CreateAndInsertRoof.
 */
using System;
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
	public class RoofToolRect : Torvolio.CyCore.Tools.ToolRectangle
	{
		/// <summary>
		/// Default roof properties for each rectangle roof, found in the constructor as in the
		/// other roof tools.
		/// </summary>
		private RoofShapeProperties properties;

		/// <summary>
		/// The base is set to a two-point rectangle, so Points[0] and Points[1] are the opposite
		/// corners once it finishes.
		/// </summary>
		public RoofToolRect(Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode) : base(doc, foil, undoText, cursor, exclusiveMode, 2, RectType.TwoPoint)
		{
			properties = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseRoofShape), 0) as RoofShapeProperties;
			if (properties == null)
				properties = new RoofShapeProperties();
			if (properties.Materials != null && properties.Materials.Count <= 0)
				properties.CreateDefaultMaterials();
			if (properties.Materials != null)
				properties.Materials.InstantiateVisuMaterials(true);
			if (cursor == null) this.CreateDefaultCursor (true);
		}

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			Tool.Result res = base.TransferPoint (point);

			// The two missing corners swap x between the picked points. Picks (0,0) and (4,3) give
			// the order (0,0), (4,0), (4,3), (0,3). p2 keeps the y and z of the first point, p4
			// those of the second.
			if (ToolStack.Kind(res) == ToolStack.Kind(Torvolio.CyCore.Tools.Tool.Result.Finished))
			{
				// Rechteckspitzen immer in einer z-Ebene festlegen, unabhängig von der vom Fenster abgefragten z-Koordinate
				Vector3 p2 = new Vector3(this.Points[0]);
				p2.x = this.Points[1].x;
				Vector3 p4 = new Vector3(this.Points[1]);
				p4.x = this.Points[0].x;

				// Corners are added in order around the rectangle, so the closed polygon does not
				// cross itself.
				Poly3 roofPoly = new Poly3();
				roofPoly.Points.Clear();
				roofPoly.Points.Add(this.Points[0]);
				roofPoly.Points.Add(p2);
				roofPoly.Points.Add(this.Points[1]);
				roofPoly.Points.Add(p4);
				roofPoly.Closed = true;

				RoofToolUtil.CreateAndInsertRoof(this.document, this.foil, this.undoText, roofPoly, properties);

				return Tool.Result.Finished;
			}

			return res;
		}
	}
}
