/*
 * Lets the user click a polyline and inserts it into the document as a TerrainElementPath. The
 * base ToolPolygon collects the clicked points in Poly. Finish, TransferPoint and OnKeyDown call
 * InsertPoly once the base reports a success-kind result. InsertPoly hands Poly to pathProps,
 * builds the path, inserts it and clears Poly for the next one. Properties exposes that same
 * pathProps instance, and OnPropertiesChanged copies its width to the cursor after an OK dialog.
 */
using System;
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
    //                    TerrainElementPathToolPolygon
    //
    //-----------------------------------------------------------------------------------------------------------

	public class TerrainElementPathToolPolygon : ToolPolygon
	{
		#region Member Data
		/// <summary>
		/// Settings every path from this tool is built from. The constructor finds them or creates
		/// them, and they are reused for each insert.
		/// </summary>
		private TerrainElementPathProperties pathProps;
		#endregion

		#region Constructor/Destructor
		public TerrainElementPathToolPolygon(
			CyCore.Document doc,
			BFoil foil,
			string undoText,
			Cursor cursor,
			ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode, ToolPolygon.PolyType.Polyline)
		{
			// Takes the application-wide properties registered for TerrainElementPath at index 0,
			// so the tool works on that instance directly.
			pathProps = (TerrainElementPathProperties)Application.BaseProps.FindBaseProperties(
				typeof(TerrainElementPath), 0);

			if (pathProps == null)
			{
				// Nothing is registered, so the tool builds its own set and fills it from the
				// stored dialog defaults.
				pathProps = new TerrainElementPathProperties(false);
				pathProps.ReadDefaults(new CyDialogDefaultsEventArgs(pathProps, false));
			}

			// A cursor passed in is kept. Only when none is given does the tool make a path cursor
			// sized to the current width.
			if (cursor == null)
				this.cursor = new CursorPathPolygon(this, pathProps.Width);
		}
		#endregion

		#region Private Methods
		private void InsertPoly()
		{
            // Repeated points are removed before the polyline is handed to the settings, so they
            // never reach the path.
            Poly.RemoveDuplicates();
            pathProps.Poly = Poly;

            // Called before the element is constructed, so the path gets these default
            // materials.
            pathProps.CreateDefaultMaterials();

			TerrainElementPath path = new TerrainElementPath(
				document, pathProps);

            var env = AECManager.GetEnvironment(document);
            // Inserts on the tool's own foil when the terrain object's foil list contains it.
            // Otherwise it falls back to the terrain foil itself.
            var foil = env.Terrain.TerrainObject.Foil.BaseObjectList.Contains(Foil) ? Foil : env.Terrain.TerrainObject.Foil;


            document.Insert(path, foil, ResourceHelper.GetString("strInsertPath"));

            // Clearing the points lets the next click start a new path instead of extending the
            // one just inserted.
            Poly.Points.Clear();
		}
		#endregion

		#region Public Methods

		//-------------------------------------------------------------------------------------------------------
		public override Tool.Result Finish(bool aborted)
		{
			Tool.Result result = base.Finish(aborted);
			// Only an unaborted finish whose base result has the success kind inserts. The tool
			// then returns Succeeded, whichever success-kind value the base gave.
			if (!aborted && ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Succeeded))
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

			// A transferred point that completes the polyline in the base inserts it at once, and
			// the base result is passed on unchanged.
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Succeeded))
				InsertPoly();

			return result;
		}

		//-------------------------------------------------------------------------------------------------------
		public override Tool.Result OnKeyDown(object sender, SysForm.KeyEventArgs e, CyCore.IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnKeyDown(sender, e, viewMap);
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Succeeded))
			{
				InsertPoly();
				// Once a key completes the polyline and the path is inserted, Failed is returned
				// in place of the success value.
				return Tool.Result.Failed;
			}

			return result;
		}

        //-------------------------------------------------------------------------------------------------------
        public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
        {
            // Only an OK dialog updates the cursor. A supplied cursor that is not a
            // CursorPathPolygon keeps its own width.
            if (e.DialogResult == SysForm.DialogResult.OK)
            {
                CursorPathPolygon cur = cursor as CursorPathPolygon;
                if (cur != null)
                    cur.PathWidth =  pathProps.Width;
            }
        }

        //-------------------------------------------------------------------------------------------------------
        #region Public Properties
        public override BasePropertiesCollList Properties
        {
            get
            {
                // Each read builds a new list that holds just the shared pathProps.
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
