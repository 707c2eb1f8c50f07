/*
 * Tool that draws a polygon of type CatmullRoomSpline and turns each finished one into a height
 * line shape, which is shown in a dialog before it is inserted. The base tool collects the points.
 * A spline can end through a transferred point, a key press or a non-aborted Finish; each path
 * calls PlaceHill and then reports Continue instead of Finished. Points pass from the drawn
 * polygon into the shared height line properties and are cleared from both afterwards.
 */
using System;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.Plugins.Terrain
{
    public class TerrainFormHeightLineToolPolygon : ToolPolygon
    {
        /// <summary>
        /// Height line settings found in the application's base properties, or defaulted with an
        /// empty point list; PlaceHill fills and empties their Points for each spline.
        /// </summary>
        private TerrainFormHeightLineProperties props;

        public TerrainFormHeightLineToolPolygon(Document doc, BFoil foil, String undoText, Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, PolyType.CatmullRoomSpline)
        {
            if (cursor == null)
                this.cursor = new CursorCatmullRoomSpline(this);

            props = (TerrainFormHeightLineProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(TerrainFormHeightLine), 0);
            if (props == null)
            {
                props = new TerrainFormHeightLineProperties(new Vector3List());
                props.ReadDefaults(new CyGUI.Base.CyDialogDefaultsEventArgs(props, false));
            }
        }

        private void PlaceHill()
        {
            // Duplicate points are dropped before the points are copied into the properties.
            Poly.RemoveDuplicates();
            props.Points.AddRange(Poly.Points);
            TerrainFormHeightLine hill = new TerrainFormHeightLine(document, props);
            if (hill.ShowDialog() == DialogResult.OK)
            {
                // On OK the hill is moved to the center of the drawn polygon. It is then inserted
                // into the tool's foil if the terrain's foil group lists it, otherwise into the
                // terrain's foil.
                hill.Transformation.MoveTo(Poly.GetCenter());
                BEnvironment environment = AECManager.GetEnvironment(document);
                document.Insert(hill, ((BGroup)environment.Terrain.TerrainObject.Foil).BaseObjectList.Contains(Foil) ? Foil : environment.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertHill"));
            }
            // Both always cleared, on OK and on cancel, so neither the drawn points nor the shared
            // properties carry points into the next spline.
            Poly.Points.Clear();
            props.Points.Clear();
        }

        public override Result Finish(bool aborted)
        {
            // The base Finish always runs first; when aborted, its result is returned and nothing
            // is placed.
            Result result = base.Finish(aborted);

            if (!aborted)
            {
                PlaceHill();
                return Result.Continue;
            }
            return result;
        }

        protected override Result TransferPoint(Vector3 point)
        {
            Result result = base.TransferPoint(point);

            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
            {
                PlaceHill();
                return Result.Continue;
            }
            return result;
        }
        
        public override Result OnKeyDown(Object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            Result result = base.OnKeyDown(sender, e, viewMap);

            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
            {
                PlaceHill();
                return Result.Continue;
            }
            return result;
        }

        public override Torvolio.CyCore.Collections.BasePropertiesCollList Properties
        {
            get
            {
                Torvolio.CyCore.Collections.BasePropertiesCollList list = new Torvolio.CyCore.Collections.BasePropertiesCollList();
                list.Add(props);
                return list;
            }
        }
    }
}
