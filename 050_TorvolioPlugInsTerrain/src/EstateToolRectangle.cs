/*
 * A drawing tool that builds a rectangular estate from two corner points. The constructor makes
 * sure the shared BEstate property list holds EstateProperties, adding one with defaults if
 * needed, and adds TerrainBorderProperties when that is the only entry. Completion through
 * TransferPoint or Finish normalises the corners into a rectangle polygon, builds a BEstate from
 * it and inserts it into the document. Properties exposes only the estate properties to the tool's
 * dialog.
 */
using System;
using System.Text;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Windows.Forms;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.Plugins.Terrain
{
	public class EstateToolRectangle : ToolRectangle
	{
		#region Fields (2) 

		private readonly BasePropertiesCollList		propList;
		private readonly EstateProperties			estateProps;

		#endregion Fields 

		#region Constructors (1) 

		public EstateToolRectangle(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode, 2, RectType.Standard)
		{
			if (cursor == null)
			{
				CreateDefaultCursor (true);
			}

			propList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList (typeof (BEstate), 0);

			// If the shared list has no EstateProperties yet, one is created, loaded with defaults
			// and added, so later tools and estates find the same instance.
			estateProps = propList.GetTypedObject (typeof (EstateProperties)) as EstateProperties;
			if (estateProps == null)
			{
				estateProps = new EstateProperties (true);
				estateProps.ReadDefaults (new CyDialogDefaultsEventArgs (estateProps, false));
				propList.Add (estateProps);
			}
			// Border properties are added only when the list holds a single entry. A list with any
			// other count is left as it is.
			if (propList.Count == 1)
			{
				var terrainBorderProps = new TerrainBorderProperties (typeof (BEstate), 0);
				propList.Add (terrainBorderProps);
			}
		}

		#endregion Constructors 

		#region Methods (1) 

		// Protected Methods (1) 

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			Tool.Result result = base.TransferPoint (point);
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Completed))
			{
				ConstructRectEstate();
				return Result.OK;
			}
			return result;
		}

		#endregion Methods 
		#region Properties (1) 

		public override BasePropertiesCollList	Properties
		{
			get 
			{
				// A new list is built on each read and holds only estateProps, so the border
				// properties are never exposed here.
				BasePropertiesCollList props = new BasePropertiesCollList();
				props.Add (estateProps);
				return props;
			}
		}

		#endregion Properties 
		// Private Methods (1) 

		private void ConstructRectEstate()
		{
			BEnvironment env = AECManager.GetEnvironment (document);
			
			// Min, Abs and the difference make click order irrelevant. For example, corners (5,8)
			// and (2,3) give x=2, y=3, width 3 and height 5.
			double x = Math.Min (Points[0].x, Points[1].x);
			double y = Math.Min (Points[0].y, Points[1].y);
			double width = Math.Abs (Points[1].x - Points[0].x);
			double height = Math.Abs (Points[1].y - Points[0].y);
			var poly = new Poly3 (new Torvolio.CyMath.Geo2D.Rect2 (x, y, width, height).CreatePolygon());

			var estate = new BEstate (document, poly, propList, false);
			estate.Props.ObjectName = ResourceHelper.GetString ("strDefaultEstateName");
			estate.ConstructSolidGeometry();

			BFoil foil = env.Terrain.TerrainObject.Foil.BaseObjectList.Contains (Foil) ? Foil : env.Terrain.TerrainObject.Foil;
			document.Insert (estate, foil, ResourceHelper.GetString ("strInsertEstate"));
			// The points are reset (Count with them) so that the next click starts a new rectangle.
			base.Points.Clear();
		}
		// Public Methods (1) 

		public override Tool.Result Finish(bool aborted)
		{
			Tool.Result res = base.Finish (aborted);
			if (!aborted)
			{
				// The estate is built only when both corners exist. Completed is still returned
				// when fewer points are present, while a non-aborted finish through TransferPoint
				// returns OK.
				if (Points.Count >= 2)
				{
					ConstructRectEstate();
				}
				return Result.Completed;
			}
			return res;
		}
	}
}
