/*
 * A rectangle tool that, once its closing point is placed, turns the rectangle spanned by the
 * first two points into the area of a terrain hill. It then opens the hill in a dialog and, on OK,
 * adds it to the document. The constructor prepares one hill properties object. TransferPoint
 * fills in that object's rectangle before building the hill from it, and Properties exposes the
 * same object. Depending on the combine mode, the hill goes in as one object or as separate height
 * points.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using System;

namespace Torvolio.Plugins.Terrain
{
    public class TerrainFormHillToolRect : ToolRectangle
    {
        TerrainFormHillProperties hillProperties;

        public TerrainFormHillToolRect(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, 2, ToolRectangle.RectType.Normal)
        {
            
            if (cursor == null)
            {
                this.CreateDefaultCursor(true);
            }

            // The cast object is used directly, so the Rect and EditInDialog values written later
            // go into whatever instance this lookup returns.
            hillProperties = (TerrainFormHillProperties)Application.BaseProps.FindBaseProperties(typeof(TerrainFormHill), 0);

            if (hillProperties == null)
            {
                hillProperties = new TerrainFormHillProperties();
                // With no registered properties, a fresh object is filled from the dialog defaults
                // instead.
                hillProperties.ReadDefaults(new CyDialogDefaultsEventArgs(hillProperties, false));
            }

        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            Tool.Result result = base.TransferPoint(point);

            // Only a result of the same kind as Close triggers the hill. Any other point is just
            // passed on.
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Close))
            {

                // The two corners are normalised into origin plus positive size. For example,
                // points (5,8) and (2,3) give x=2, y=3, w=3, h=5.
                double x = Math.Min(this.Points[0].x, this.Points[1].x);
                double y = Math.Min(this.Points[0].y, this.Points[1].y);
                double w = Math.Abs(this.Points[1].x - this.Points[0].x);
                double h = Math.Abs(this.Points[1].y - this.Points[0].y);
                hillProperties.Rect = new Rect2(x, y, w, h);
                hillProperties.EditInDialog = true;

                TerrainFormHill terrainFormHill = new TerrainFormHill(this.document, hillProperties);


                if (terrainFormHill.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    // Reset after OK, so the stored properties no longer request dialog editing.
                    terrainFormHill.Props.EditInDialog = false;

                    // OrReplace inserts no hill object. Each of the hill's height points becomes
                    // its own TerrainFormHeightPoint.
                    if (terrainFormHill.CombineMode != BTerrain.TerrainOp.OrReplace)
                    {
                        BEnvironment environment = AECManager.GetEnvironment(this.document);
                        // Goes into the tool's foil only if the terrain foil's object list holds
                        // it, otherwise into the terrain foil.
                        this.document.Insert(terrainFormHill, environment.Terrain.TerrainObject.Foil.BaseObjectList.Contains(this.Foil) ? this.Foil : environment.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertHill"));
                    }
                    else
                    {
                        BaseObjectCollList hills = new BaseObjectCollList();

                        foreach (Vertex3 vertex in terrainFormHill.HeightPoints)
                        {
                            TerrainFormHeightPointProperties terrainFormPointProps = new TerrainFormHeightPointProperties(vertex.Position);
                            terrainFormPointProps.ReadDefaults(new CyDialogDefaultsEventArgs(terrainFormPointProps, false));

                            TerrainFormHeightPoint hill = new TerrainFormHeightPoint(this.document, terrainFormPointProps);
                            hills.Add(hill);
                        }

                        // When the hill yields no height points, nothing is inserted.
                        if (hills.Count > 0)
                        {
                            BEnvironment environment = AECManager.GetEnvironment(this.document);
                            // Views are re-enabled in the finally only if this call disabled them.
                            bool viewsDisabled = this.document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                            try
                            {
                                // Terrain updates are locked around the batch insert.
                                environment.Terrain.TerrainObject.LockUpdate();
                                this.document.Insert(hills, environment.Terrain.TerrainObject.Foil.BaseObjectList.Contains(this.Foil) ? this.Foil : environment.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertHill"));
                                environment.Terrain.TerrainObject.UnlockUpdate();
                            }
                            finally
                            {
                                if (viewsDisabled)
                                {
                                    this.document.EnableAllViewMans(true);
                                }
                            }
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Each read builds a new list holding the single hill properties object.
        /// </summary>
        public override BasePropertiesCollList Properties
        {
            get
            {
                BasePropertiesCollList props = new BasePropertiesCollList();
                props.Add(hillProperties);

                return props;
            }
        }

    }
}
