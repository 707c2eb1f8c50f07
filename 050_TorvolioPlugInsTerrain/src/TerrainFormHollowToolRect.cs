/*
 * Picks two corner points, turns them into a rectangle and opens a hollow terrain form dialog for
 * it. On OK, a hollow whose combine mode is not Replace is inserted as a single object. With
 * Replace, each of the hollow's height points becomes its own height-point object, and the batch
 * is inserted while view and terrain updates are held back. Settings come from a registered
 * property set when one is found, otherwise from fresh defaults.
 */
using System;
using System.Text;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;

using Torvolio.CyGUI.Base;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore.Collections;

namespace Torvolio.Plugins.Terrain
{
    public class TerrainFormHollowToolRect : ToolRectangle
    {
        /// <summary>
        /// One instance is reused for every rectangle this tool handles, so Rect and EditInDialog
        /// are overwritten on each use.
        /// </summary>
        private TerrainFormHollowProperties properties;

        public TerrainFormHollowToolRect(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode)
           :
           base(doc, foil, undoText, cursor, exclusiveMode, 2, RectType.RectTwoPoints)
        {
            if (cursor == null)
            {
                CreateDefaultCursor(true);
            }

            // Reusing a found property set carries its values into new hollows; the fallback reads
            // the dialog defaults instead.
            properties = (TerrainFormHollowProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(TerrainFormHollow), 0);
            if (properties == null)
            {
                properties = new TerrainFormHollowProperties();
                properties.ReadDefaults(new CyDialogDefaultsEventArgs(properties, false));
            }
        }

        protected override Result TransferPoint(Vector3 point)
        {
            Result result = base.TransferPoint(point);
            // Only a Done result means both corner points are in Points.
            if (result == Result.Done)
            {
                // Corners (5,2) and (1,7) give origin (1,2) and size (4,5), so the pick order does
                // not matter.
                double minx = System.Math.Min(Points[0].x, Points[1].x);
                double miny = System.Math.Min(Points[0].y, Points[1].y);
                double sx = System.Math.Abs(Points[1].x - Points[0].x);
                double sy = System.Math.Abs(Points[1].y - Points[0].y);

                properties.Rect = new Rect2(minx, miny, sx, sy);

                // The flag is on while the dialog edits the properties and is cleared after OK.
                properties.EditInDialog = true;
                TerrainFormHollow hollow = new TerrainFormHollow(document, properties);
                if (hollow.ShowDialog() == DialogResult.OK)
                {
                    hollow.Props.EditInDialog = false;

                    if (hollow.CombineMode != BTerrain.TerrainOp.Replace)
                    {
                        BEnvironment envi = AECManager.GetEnvironment(document);
                        // The target is this tool's foil if the terrain foil's object list holds
                        // it, else the terrain foil itself.
                        document.Insert(hollow, envi.Terrain.TerrainObject.Foil.BaseObjectList.Contains(this.Foil) ? this.Foil : envi.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertHollow"));
                    }
                    else
                    {
                        BaseObjectCollList list = new BaseObjectCollList();
                        foreach (Vertex3 vertex in hollow.HeightPoints)
                        {
                            // Each height point is built from its vertex position and then given
                            // default settings.
                            TerrainFormHeightPointProperties hpProps = new TerrainFormHeightPointProperties(vertex.Position);
                            hpProps.ReadDefaults(new CyDialogDefaultsEventArgs(hpProps, false));
                            TerrainFormHeightPoint hp1 = new TerrainFormHeightPoint(document, hpProps);
                            list.Add(hp1);
                        }

                        // With no height points, nothing is inserted.
                        if (list.Count > 0)
                        {
                            BEnvironment envi = AECManager.GetEnvironment(document);

                            // do inserting
                            bool enabled = document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                            try
                            {
                                // Locking the terrain lets the whole list go in before the terrain
                                // updates.
                                envi.Terrain.TerrainObject.LockUpdate();
                                document.Insert(list, envi.Terrain.TerrainObject.Foil.BaseObjectList.Contains(this.Foil) ? this.Foil : envi.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertHollow"));
                                envi.Terrain.TerrainObject.UnlockUpdate();
                            }
                            finally
                            {
                                if (enabled)
                                {
                                    document.EnableAllViewMans(true);
                                }
                            }
                        }
                    }
                }
            }

            return result;
        }

        public override BasePropertiesCollList Properties
        {
            get
            {
                // A new list is built on each read, wrapping the single shared properties
                // instance.
                BasePropertiesCollList props = new BasePropertiesCollList();
                props.Add(properties);

                return props;
            }
        }
    }
}
