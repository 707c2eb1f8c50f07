/*
 * Lets the user click a polyline and inserts it into the document as a TerrainElementWater in Path
 * style. waterProps come from the application's base properties or are built from defaults.
 * InsertPoly gives them Poly and the Path style, builds the element, inserts it and clears Poly.
 * Finish, TransferPoint and OnKeyDown call InsertPoly when the base ToolPolygon reports success.
 * Finish also needs more than one distinct point and returns the base result unchanged. Properties
 * exposes waterProps, and OnPropertiesChanged copies its width to the cursor after an OK dialog.
 */
using System;
using System.IO;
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
    //                    TerrainElementRiverToolPolygon
    //
    //-----------------------------------------------------------------------------------------------------------

    public class TerrainElementRiverToolPolygon : ToolPolygon
    {
		#region Member Data
        /// <summary>
        /// Water settings shared by every element this tool inserts. The Path style is forced on
        /// them.
        /// </summary>
        private TerrainElementWaterProperties waterProps;
		#endregion

		#region Constructor/Destructor
        public TerrainElementRiverToolPolygon(
            CyCore.Document doc,
            BFoil foil,
            string undoText,
            Cursor cursor,
            ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, ToolPolygon.PolyType.Polyline)
        {
            // Takes the application-wide properties registered for TerrainElementWater at index 0.
            // If there are none, it creates a set and fills it from the stored defaults.
            waterProps = (TerrainElementWaterProperties)Application.BaseProps.FindBaseProperties(
                typeof(TerrainElementWater), 0);

            if (waterProps == null)
            {
                waterProps = new TerrainElementWaterProperties(false);
                waterProps.ReadDefaults(new CyDialogDefaultsEventArgs(waterProps, false));
            }

            // Setting the style here as well as in InsertPoly means Properties already shows the
            // Path style before the first insert.
            waterProps.Style = TerrainElementWater.Style.Path;

            // A supplied cursor is kept. Otherwise the tool draws a path cursor sized to the water
            // width.
            if (cursor == null)
                this.cursor = new CursorPathPolygon(this, waterProps.Width);
        }
		#endregion

		#region Private Methods
		private void InsertPoly()
		{
            // Repeated points are removed before the polyline is handed to the settings.
            Poly.RemoveDuplicates();
            waterProps.Poly = Poly;
            // The style is applied again on every insert, so each element is built in Path style
            // whatever the shared settings hold at that moment.
            waterProps.Style = TerrainElementWater.Style.Path;

            TerrainElementWater water = new TerrainElementWater(
                document, waterProps);

            var env = AECManager.GetEnvironment(document);
            // Uses the tool's foil when the terrain object's foil list contains it, and the
            // terrain foil otherwise.
            var foil = env.Terrain.TerrainObject.Foil.BaseObjectList.Contains(Foil) ? Foil : env.Terrain.TerrainObject.Foil;

			document.Insert(water, foil, ResourceHelper.GetString("strInsertWater"));

            // Clearing the points lets the next click start a new water path.
            Poly.Points.Clear();
		}
		#endregion

		#region Public Methods

        //-------------------------------------------------------------------------------------------------------
		public override Tool.Result Finish(bool aborted)
		{
			Tool.Result result = base.Finish(aborted);
            // Only an unaborted finish with a success-kind base result can insert.
            if (!aborted && ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Succeeded))
            {
                Poly.RemoveDuplicates();
                // A polyline left with one distinct point is dropped without inserting. In both
                // cases the base result is returned as it came.
                if (Poly.Points.Count > 1)
                    InsertPoly();
                return result;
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
            // After a key completes the polyline and the water is inserted, Failed is returned in
            // place of the success value.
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
            // Only an OK dialog updates the cursor, and only when it is a CursorPathPolygon.
            if (e.DialogResult == SysForm.DialogResult.OK)
            {
                CursorPathPolygon cur = cursor as CursorPathPolygon;
                if (cur != null)
                    cur.PathWidth = waterProps.Width;
            }
        }

        //-------------------------------------------------------------------------------------------------------
        #region Public Properties
        public override BasePropertiesCollList Properties
        {
            get
            {
                // Each read builds a new list holding just the shared waterProps.
                BasePropertiesCollList list =
                    new BasePropertiesCollList();

                list.Add(waterProps);

                return list;
            }
        }
        #endregion

		#endregion
    }
}
