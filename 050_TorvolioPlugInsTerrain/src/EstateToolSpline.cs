/*
 * A drawing tool that gathers spline control points with a spline cursor and turns them into an
 * estate. It prepares the shared BEstate property list as the rectangle tool does. On completion,
 * ConstructSplineEstate samples a smooth outline through the points into the shared
 * EstateProperties.Poly. It then builds a BEstate from the control points themselves, passing true
 * as the last argument, and inserts it into the document. Properties exposes only the estate
 * properties.
 */
using System;
using System.Collections.Generic;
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
using System.Windows.Forms;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.Plugins.Terrain
{
	public class EstateToolSpline : ToolPolygon
	{
		#region Fields (2) 

		private readonly	BasePropertiesCollList	propList;
		private readonly	EstateProperties		estateProps;

		#endregion Fields 

		#region Constructors (1) 

		public EstateToolSpline (Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode)
			: base (doc, foil, undoText, cursor, exclusiveMode, PolyType.Spline)
		{
			propList	= Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList (typeof (BEstate), 0);
			estateProps = propList.GetTypedObject (typeof (EstateProperties)) as EstateProperties;
			if (estateProps == null)
			{
				estateProps = new EstateProperties (true);
				estateProps.ReadDefaults (new CyDialogDefaultsEventArgs (estateProps, false));
				propList.Add (estateProps);
			}
			if (propList.Count == 1)
			{
				var terrainBorderProps = new TerrainBorderProperties (typeof (BEstate), 0);
				propList.Add (terrainBorderProps);
			}

			if (cursor == null)
			{
				// Without a given cursor, a CursorCatmullRoomSpline bound to this tool is used.
				this.cursor = new CursorCatmullRoomSpline (this);
			}
		}

		#endregion Constructors 

		#region Methods (5) 

		// Private Methods (1) 

		private void ConstructSplineEstate()
		{
			Poly.RemoveDuplicates();
			// With fewer than two points, no estate is built and the points are not cleared.
			if (Poly.Points.Count < 2)
			{
				return;
			}

			var p1		= new Poly3();
			var p2		= new Poly3();
			// Each end is extended by mirroring its neighbour, so the first and last spans also
			// have four points. For example, P0=(0,0) and P1=(4,0) give a leading point of (-4,0).
			p1.Points.Add (Poly.Points[0] + (Poly.Points[0] - Poly.Points[1]));
			p1.Points.AddRange (Poly.Points);
			p1.Points.Add (Poly.Points[Poly.Points.Count - 1] + (Poly.Points[Poly.Points.Count - 1] - Poly.Points[Poly.Points.Count - 2]));

			// Each span between two real points yields 8 samples at t = 0, 0.125 ... 0.875. The
			// end point of a span is not sampled and comes in as the start of the next span; the
			// last point is added after the loop.
			int tesselation	= 8;
			double t;
			double td		= 1.0 / tesselation;
			// With n real points, p1 holds n+2 points and j runs from 1 to n-1, giving one span
			// per pair. For example, 3 points give 2 spans, 16 samples and 17 points with the last
			// one added.
			for (int j = 1; j < p1.PointCount - 2; j++)
			{
				Vector3 p00 = p1.Points[j - 1];
				Vector3 p01 = p1.Points[j];
				Vector3 p02 = p1.Points[j + 1];
				Vector3 p03 = p1.Points[j + 2];
				t = 0;
				for (int i = 0; i < tesselation; i++)
				{
					// Each sample lies between p01 and p02; p00 and p03 shape the curve.
					Vector3 p = TerrainMath.CatmullRoomInterpolate (p00, p01, p02, p03, t);
					p2.Points.Add (p);
					t += td;
				}
			}
			p2.Points.Add (Poly.Points[Poly.Points.Count - 1]);
			// estateProps is the instance held in propList, so the sampled closed outline reaches
			// the estate built below through that list.
			estateProps.Poly = p2;
			estateProps.Poly.Closed = true;

			// The control polygon, not the sampled outline, is closed and passed to the estate.
			Poly.RemoveDuplicates();
			Poly.Closed = true;
			BEnvironment env = AECManager.GetEnvironment (document);
			var est = new BEstate (document, Poly, propList, true);
			est.Props.ObjectName = ResourceHelper.GetString ("strDefaultEstateName");
			est.ConstructSolidGeometry();

			BFoil foil = env.Terrain.TerrainObject.Foil.BaseObjectList.Contains (Foil) ? Foil : env.Terrain.TerrainObject.Foil;
			document.Insert (est, foil, ResourceHelper.GetString ("strInsertEstate"));
			Poly.Points.Clear();
		}

		// Public Methods (4) 

		public override Tool.Result Finish(bool aborted)
		{
			Tool.Result res = base.Finish (aborted);
			if (!aborted)
			{
				ConstructSplineEstate();
				return Result.Completed;
			}
			return res;
		}

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			// Unlike the key path, this returns the base result unchanged after building the
			// estate.
			Tool.Result result = base.TransferPoint (point);
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Completed))
			{
				ConstructSplineEstate();
			}
			return result;
		}

		public override Tool.Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnKeyDown (sender, e, viewMap);
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Completed))
			{
				ConstructSplineEstate();
				return Result.OK;
			}
			return result;
		}

		public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
		{
			// The path width is set only after an OK dialog and only when the current cursor is a
			// CursorPathSpline.
			if (e.DialogResult == DialogResult.OK)
			{
				var c = cursor as CursorPathSpline;
				if (c != null)
				{
					c.PathWidth = 10.0;
				}
			}
		}

		#endregion Methods 
		#region Properties (1) 

		public override BasePropertiesCollList	Properties
		{
			get 
			{
				// A new list is built on each read and holds only estateProps.
				BasePropertiesCollList props = new BasePropertiesCollList();
				props.Add (estateProps);
				return props;
			}
		}
		#endregion Properties 
	}
}
