/*
 * Lets the user click points and inserts a TerrainElementPath that follows a sampled curve through
 * them rather than the straight polyline. InsertPoly pads the clicked points with one extrapolated
 * guide point at each end. It then samples TerrainMath.CatmullRoomInterpolate eight times per
 * segment and gives the sampled polyline to pathProps before inserting the path and clearing Poly.
 * Finish inserts whenever at least two distinct points remain, whatever the base result.
 * TransferPoint and OnKeyDown insert only on a success-kind base result. Properties and
 * OnPropertiesChanged expose pathProps and keep a CursorPathSpline's width in step with it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using SysForm = System.Windows.Forms;


using Torvolio.PrilaZo.Windows.Forms;

using Torvolio.CyGUI.Base;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;




namespace Torvolio.Plugins.Terrain
{
    //-----------------------------------------------------------------------------------------------------------
    //
    //                    TerrainElementPathToolSpline
    //
    //-----------------------------------------------------------------------------------------------------------

	public class TerrainElementPathToolSpline : ToolPolygon
	{
		#region Member Data
		/// <summary>
		/// Shared path settings. Their Poly is replaced by the sampled curve on each insert.
		/// </summary>
		private TerrainElementPathProperties pathProps;
		#endregion

		#region Constructor/Destructor
		public TerrainElementPathToolSpline(
			CyCore.Document doc,
			BFoil foil,
			string undoText,
			Cursor cursor,
			ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode, ToolPolygon.PolyType.Polyline)
		{
			// Uses the application-wide properties registered for TerrainElementPath at index 0.
			// If there are none, it creates a set and fills it from the stored defaults.
			pathProps = (TerrainElementPathProperties)Application.BaseProps.FindBaseProperties(
				typeof(TerrainElementPath), 0);

			if (pathProps == null)
			{
				pathProps = new TerrainElementPathProperties(false);
				pathProps.ReadDefaults(new CyDialogDefaultsEventArgs(pathProps, false));
			}

			// A supplied cursor is kept. Otherwise the tool makes a spline cursor sized to the
			// path width.
			if (cursor == null)
				this.cursor = new CursorPathSpline(this, pathProps.Width);
		}
		#endregion

		#region Private Methods
		private void InsertPoly()
		{
            Poly.RemoveDuplicates();
            // outline holds the clicked points plus two guide points, and poly collects the
            // samples.
            Poly3 outline = new Poly3();
            Poly3 poly = new Poly3();

            // The leading guide point mirrors the second point through the first: for points (0,0)
            // and (2,0) it is (0,0) + ((0,0) - (2,0)) = (-2,0). Reading Points[1] needs at least
            // two points after RemoveDuplicates.
            outline.Points.Add(Poly.Points[0] + (Poly.Points[0] - Poly.Points[1]));
            outline.Points.AddRange(Poly.Points);
            // The trailing guide point mirrors the next-to-last point through the last one in the
            // same way.
            outline.Points.Add(Poly.Points[Poly.Points.Count - 1] + (Poly.Points[Poly.Points.Count - 1] - Poly.Points[Poly.Points.Count - 2]));

            // There are eight samples per segment with deltaT = 0.125, so t takes the values 0,
            // 0.125, ..., 0.875.
            int samplesPerSpan = 8;
            double t;
            double deltaT = 1.0 / samplesPerSpan;

            // One pass per original segment. With n clicked points the outline holds n + 2 points,
            // giving n - 1 segments and 8 * (n - 1) samples, and the last clicked point ends them.
            for (int i = 1; i < outline.PointCount - 2; ++i)
            {
                // Each pass feeds four consecutive outline points to the interpolation. With i = 1
                // the first of them is the leading guide point, and on the last pass the fourth is
                // the trailing one.
                Vector3 p0 = outline.Points[i - 1];
                Vector3 p1 = outline.Points[i];
                Vector3 p2 = outline.Points[i + 1];
                Vector3 p3 = outline.Points[i + 2];

                // t is reset for every segment, so rounding from the repeated additions does not
                // carry from one segment into the next.
                t = 0;
                for (int j = 0; j < samplesPerSpan; ++j)
                {
                    // t never reaches 1, so each segment's end point is left to the next segment's
                    // start. The very last clicked point is added after the loop.
                    Vector3 inter = TerrainMath.CatmullRoomInterpolate(p0, p1, p2, p3, t);
                    poly.Points.Add(inter);
                    t += deltaT;
                }
            }
            // Adds the last clicked point, which sits at outline index Count - 2 just before the
            // trailing guide point, as a new Vector3. With 3 clicked points the path gets 8 * 2 +
            // 1 = 17 points.
            poly.Points.Add(new Vector3(outline.Points[outline.PointCount - 2]));

            // The sampled polyline, not the clicked points, becomes the path's geometry.
            pathProps.Poly = poly;
			TerrainElementPath path = new TerrainElementPath(
				document, pathProps);
		
			
			BEnvironment environment = AECManager.GetEnvironment(document);
			// Uses the tool's foil when the terrain object's foil list contains it, and the
			// terrain foil otherwise.
			BFoil layer = environment.Terrain.TerrainObject.Foil.BaseObjectList.Contains(this.Foil) ?
				this.Foil : environment.Terrain.TerrainObject.Foil;
			document.Insert(path, layer, ResourceHelper.GetString("strInsertPath"));

            // Only the clicked points are cleared. The sampled poly stays in pathProps.
            Poly.Points.Clear();
		}
		#endregion

		#region Public Methods

		//-------------------------------------------------------------------------------------------------------
		public override Tool.Result Finish(bool aborted)
		{
			Tool.Result result = base.Finish(aborted);
			// Duplicates are removed first, so the count below tests distinct points. An aborted
			// finish, or one with fewer than two points, returns the base result without
			// inserting.
			Poly.RemoveDuplicates();
			if (!aborted && Poly.Points.Count >= 2)
            {
                InsertPoly();
				return Tool.Result.Succeeded;
            }

			return result;
		}

		//-------------------------------------------------------------------------------------------------------
		protected override Tool.Result TransferPoint(Vector3 point)
		{
			Tool.Result result = base.TransferPoint(point);

			// Inserts as soon as the base reports that a transferred point completed the polyline,
			// and passes the base result on.
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Succeeded))
				InsertPoly();

			return result;
		}

		//-------------------------------------------------------------------------------------------------------
		public override Tool.Result OnKeyDown(object sender, SysForm.KeyEventArgs e, CyCore.IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnKeyDown(sender, e, viewMap);
			// After a key completes the curve and the path is inserted, Failed is returned instead
			// of the success value.
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Succeeded))
			{
				InsertPoly();
				return Tool.Result.Failed;
			}

			return result;
		}

        //-------------------------------------------------------------------------------------------------------
        public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
        {
            // Only an OK dialog updates the cursor, and only when it is a CursorPathSpline.
            if (e.DialogResult == SysForm.DialogResult.OK)
            {
                CursorPathSpline cur = cursor as CursorPathSpline;
                if (cur != null)
                    cur.PathWidth = pathProps.Width;
            }
        }

        //-------------------------------------------------------------------------------------------------------
        #region Public Properties
        public override BasePropertiesCollList Properties
        {
            get
            {
                // Each read returns a new list holding just the shared pathProps.
                BasePropertiesCollList list =
                    new BasePropertiesCollList();

                list.Add(pathProps);

                return list;
            }
        }
        #endregion

        #endregion
    }
}
