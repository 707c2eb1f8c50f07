/*
 * A polygon tool that turns each completed polygon into a horizontal water element on the terrain.
 * The constructor picks up stored base properties for water elements, or builds defaulted ones if
 * none are found. One properties object is reused for every element created, and the same object
 * is exposed through Properties. A water element is created when the polygon finishes without
 * being aborted, when a key press or a transferred point is reported as handled. Each creation
 * inserts the element and then clears the polygon points for the next one.
 */
namespace Torvolio.Plugins.Terrain
{
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements.Terrain;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CaltaRa.Model;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Hatchures;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyMath;
    using System;
    using System.Windows.Forms;

    public class TerrainElementWaterToolPolygon : ToolPolygon
    {
        private TerrainElementWaterProperties mWaterProperties;

        public TerrainElementWaterToolPolygon(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode) : base(doc, foil, undoText, cursor, exclusiveMode, PolyType.Polygon)
        {
            // A null cursor is replaced by the base tool's default cursor.
            if (cursor == null)
            {
                base.CreateDefaultCursor(true);
            }
            this.mWaterProperties = (TerrainElementWaterProperties) Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(TerrainElementWater), 0);
            if (this.mWaterProperties == null)
            {
                this.mWaterProperties = new TerrainElementWaterProperties(false);
                this.mWaterProperties.ReadDefaults(new CyDialogDefaultsEventArgs(this.mWaterProperties, false));
            }
            // The style is set here and again before each creation, so the element is always
            // horizontal.
            this.mWaterProperties.Style = TerrainElementWater.Style.Horizontal;
        }

        private void CreateTerrainElementWater()
        {
            // Duplicate points are removed before the polygon is handed to the properties.
            base.Poly.RemoveDuplicates();
            this.mWaterProperties.Poly = base.Poly;
            this.mWaterProperties.Style = TerrainElementWater.Style.Horizontal;
            TerrainElementWater baseObject = new TerrainElementWater(base.document, this.mWaterProperties);
            BEnvironment environment = AECManager.GetEnvironment(base.document);
            // The element goes onto the tool's current foil when the terrain foil's group lists
            // it; otherwise it goes onto the terrain foil itself.
            base.document.Insert(baseObject, (((BGroup) environment.Terrain.TerrainObject.Foil).BaseObjectList.Contains(base.Foil) ? base.Foil : environment.Terrain.TerrainObject.Foil), ResourceHelper.GetString("strInsertWater"));
            // Clearing the points lets the next polygon start empty.
            base.Poly.Points.Clear();
        }

        public override Tool.Result Finish(bool aborted)
        {
            // The base finish always runs first; an aborted finish creates nothing and returns the
            // base result.
            Result result = base.Finish(aborted);
            if (!aborted)
            {
                this.CreateTerrainElementWater();
                return Result.Handled;
            }
            return result;
        }

        public override Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            Result result = base.OnKeyDown(sender, e, viewMap);
            // Only the kind of result is compared. A handled key creates the element, and the
            // method then returns Handling instead of Handled.
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Handled))
            {
                this.CreateTerrainElementWater();
                return Result.Handling;
            }
            return result;
        }

        public override BasePropertiesCollList Properties
        {
            get
            {
                // A new list holding only the shared properties object is built on each read.
                return new BasePropertiesCollList { this.mWaterProperties };
            }
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            Result result = base.TransferPoint(point);
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Handled))
            {
                this.CreateTerrainElementWater();
            }
            return result;
        }
    }
}
