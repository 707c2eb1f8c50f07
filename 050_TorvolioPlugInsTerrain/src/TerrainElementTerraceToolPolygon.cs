/*
 * Lets the user draw a closed polygon and turns it into a terrace element. The constructor fetches
 * the stored property list for terraces and makes sure it holds terrace properties. When the list
 * has only that one entry, it also adds border properties for the bed element. When Finish,
 * TransferPoint or OnKeyDown sees a finishing result, CreateTerraceForPoly builds the terrace from
 * the whole list, inserts it and clears the points. Properties exposes only the terrace
 * properties.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;

namespace Torvolio.Plugins.Terrain
{   
    /// <exclude></exclude>
    public sealed class TerrainElementTerraceToolPolygon : Torvolio.CyCore.Tools.ToolPolygon
    {
        /// <summary>
        /// The full list passed to new terraces, holding the terrace properties and the border
        /// properties.
        /// </summary>
        readonly Torvolio.CyCore.Collections.BasePropertiesCollList _propsColl;
        Torvolio.CaltaRa.Elements.Terrain.TerrainElementTerraceProperties _props;

        public TerrainElementTerraceToolPolygon(Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, PolyType.Closed)
        {
            // Create the default cursor if none was given.
            if (cursor == null)
                CreateDefaultCursor(true);

            _propsColl = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(Torvolio.CaltaRa.Elements.Terrain.TerrainElementTerrace), 0);
            // Picks the terrace entry out of the list; the cast gives null when the list has none.
            _props = _propsColl.GetTypedObject(typeof(Torvolio.CaltaRa.Elements.Terrain.TerrainElementTerraceProperties)) as Torvolio.CaltaRa.Elements.Terrain.TerrainElementTerraceProperties;

            if (_props == null)
            {
                _props = new Torvolio.CaltaRa.Elements.Terrain.TerrainElementTerraceProperties(true);

                _props.ReadDefaults(new Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs(_props, false));
                // Added to the list, so the next tool created finds the same set.
                _propsColl.Add(_props);
            }

            // A count of one means only the terrace entry is present. A fresh list goes from zero
            // to one entry above and to two here; later tools see two and add nothing.
            if (_propsColl.Count == 1)
            {
                var borderProps = new Torvolio.CaltaRa.Elements.Terrain.TerrainBorderProperties(typeof(Torvolio.CaltaRa.Elements.Terrain.TerrainElementBed), 0);
                _propsColl.Add(borderProps);
            }
        }

        void CreateTerraceForPoly()
        {
            Poly.RemoveDuplicates();

            _props.Poly = Poly;
            // Built from the whole list, so the border settings come along even though Properties
            // shows only the terrace set.
            var newPlot = new Torvolio.CaltaRa.Elements.Terrain.TerrainElementTerrace(this.document, _propsColl);
            // The terrace goes into the tool's foil when the terrain foil's object list contains
            // it, otherwise into the terrain foil.
            var environment = Torvolio.CaltaRa.AECManager.GetEnvironment(this.document);

            // BaseFoil to use:
            document.Insert(newPlot, (environment.Terrain.TerrainObject.Foil as BGroup).BaseObjectList.Contains(this.Foil) ? this.Foil : environment.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertTerrace"));

            // Reset the point collection.
            Poly.Points.Clear();
        }

        // Callbacks
        public override Torvolio.CyCore.Tools.Tool.Result Finish(bool aborted)
        {
            var result = base.Finish(aborted);

            // Only the aborted flag is checked: any finish that is not aborted builds the terrace
            // and returns Finish, whatever the base returned.
            if (!aborted)
            {
                CreateTerraceForPoly();
                return Result.Finish;
            }

            return result;
        }

        protected override Torvolio.CyCore.Tools.Tool.Result TransferPoint(Torvolio.CyMath.Vector3 point)
        {
            var result = base.TransferPoint(point);

            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finish))
            {
                CreateTerraceForPoly();
            }

            return result;
        }

        public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, Torvolio.CyCore.IViewMapGeo viewMap)
        {
            var result = base.OnKeyDown(sender, e, viewMap);

            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finish))
            {
                CreateTerraceForPoly();
                // Once the terrace is built, the key is reported as consumed instead of returning
                // Finish.
                return Result.ConsumeEvent;
            }

            return result;
        }

        #region Property

        // Properties of this tool.
        public override Torvolio.CyCore.Collections.BasePropertiesCollList Properties
        {
            get
            {
                // Builds a new list on each call, holding only the terrace entry and not the
                // border properties.
                var propsList = new Torvolio.CyCore.Collections.BasePropertiesCollList();
                propsList.Add(_props);
                return propsList;
            }
        }

        #endregion
    }
}
