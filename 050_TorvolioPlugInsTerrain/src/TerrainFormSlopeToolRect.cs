/*
 * A three-point terrain tool: the first two clicks span a rectangle in the ground plane, and the
 * third picks the edge the slope is measured from. Once the base accepts the points, the rectangle
 * and a unit direction are written into the tool's slope properties and a dialog edits them. On OK
 * the slope is inserted, or in cut-away mode its height points are inserted as separate objects.
 * Both land in the tool's foil if the terrain foil lists it, otherwise in the terrain foil.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI.Base;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.Plugins.Terrain
{
    public class TerrainFormSlopeToolRect : ToolNPoints
    {
        /// <summary>
        /// Slope settings looked up by type, or built from defaults when none are registered; each
        /// finished rectangle overwrites them, and the Properties getter exposes them.
        /// </summary>
        private TerrainFormSlopeProperties props;

        public TerrainFormSlopeToolRect(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, 3)
        {
            // A default cursor is created only when the caller supplies none.
            if (cursor == null)
                this.cursor = new TerrainFormSlopeCursor(this);
            adjustAtObjectFlags = SnapOnObjectFlags.Vertex;
            props = (TerrainFormSlopeProperties)CyCore.Application.BaseProps.FindBaseProperties(typeof(TerrainFormSlope), 0);
            if (props == null)
            {
                props = new TerrainFormSlopeProperties();
                props.ReadDefaults(new CyDialogDefaultsEventArgs(props, false));
            }
        }

        protected override Result TransferPoint(Vector3 point)
        {
            // Flattening z keeps every point in the ground plane, so the NearEqual checks below
            // ignore height.
            point.z = 0.0;
            // A second click on the first point would give a zero-size rectangle, so the click is
            // retried.
            if (Points.Count == 1)
            {
                if (point.NearEqual(Points[0]))
                    return Result.Retry;
            }
            else if (Points.Count == 2)
            {
                // A third click at the rectangle's center leaves no dominant axis to choose an
                // edge from, so it is retried; corners (0,0) and (4,2) give center (2,1).
                double left = Math.Min(Points[0].x, Points[1].x);
                double top = Math.Min(Points[0].y, Points[1].y);
                double width = Math.Abs(Points[1].x - Points[0].x);
                double height = Math.Abs(Points[1].y - Points[0].y);

                Vector3 center = new Vector3();
                center.x = left + width / 2;
                center.y = top + height / 2;

                if (point.NearEqual(center))
                    return Result.Retry;
            }

            Result res = base.TransferPoint(point);

            // Only the kind of the result is compared, so any success variant runs the slope step.
            if (ToolStack.Kind(res) == ToolStack.Kind(Result.Success))
            {
                double left = Math.Min(Points[0].x, Points[1].x);
                double top = Math.Min(Points[0].y, Points[1].y);
                double width = Math.Abs(Points[1].x - Points[0].x);
                double height = Math.Abs(Points[1].y - Points[0].y);
                
                props.Rect = new Rect2(left, top, width, height);

                Vector3 center = new Vector3(left + width / 2, top + height / 2, 0);
                Vector3 pto = new Vector3();
                // The larger offset from the center picks the edge. With corners (0,0) and (4,2)
                // and a third point (5,1.5), dx is 3 and dy is 0.5, so pto is (4,1) and the
                // direction becomes (-1,0), from that edge toward the center.
                if (Math.Abs(center.x - Points[2].x) > Math.Abs(center.y - Points[2].y))
                {
                    pto.x = Points[2].x > center.x ? left + width : left;
                    pto.y = center.y;
                }
                else
                {
                    pto.x = center.x;
                    pto.y = Points[2].y > center.y ? top + height : top;
                }
                
                props.Direction = new Vector2(center - pto);
                props.Direction.Normalize();

                // The flag stays set while the dialog edits the properties and is cleared only
                // after OK.
                props.EditInDialog = true;
                TerrainFormSlope terrainFormSlope = new TerrainFormSlope(document, props);
                if (terrainFormSlope.ShowDialog() == DialogResult.OK)
                {
                    terrainFormSlope.Props.EditInDialog = false;
                    if (terrainFormSlope.CombineMode != BTerrain.TerrainOp.CutAway)
                    {
                        BEnvironment environment = AECManager.GetEnvironment(document);
                        document.Insert(terrainFormSlope, environment.Terrain.TerrainObject.Foil.BaseObjectList.Contains(Foil) ?
                            Foil : environment.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertSlope"));
                    }
                    else
                    {
                        // In cut-away mode the slope object is not inserted; each of its height
                        // points becomes a height-point object with default settings.
                        BaseObjectCollList nonRemovedPoints = new BaseObjectCollList();
                        foreach (Vertex3 heightPoint in terrainFormSlope.HeightPoints)
                        {
                            TerrainFormHeightPointProperties heightPointProps = new TerrainFormHeightPointProperties(heightPoint.Position);
                            heightPointProps.ReadDefaults(new CyDialogDefaultsEventArgs(heightPointProps, false));
                            TerrainFormHeightPoint obj = new TerrainFormHeightPoint(document, heightPointProps);
                            nonRemovedPoints.Add(obj);
                        }
                        if (nonRemovedPoints.Count > 0)
                        {
                            BEnvironment environment = AECManager.GetEnvironment(document);
                            // View updates accumulate during the bulk insert; views are re-enabled
                            // only if this call disabled them.
                            bool viewsDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                            try
                            {
                                // Terrain updates are held back so the terrain recomputes once
                                // after all points are inserted.
                                environment.Terrain.TerrainObject.LockUpdate();
                                document.Insert(nonRemovedPoints, environment.Terrain.TerrainObject.Foil.BaseObjectList.Contains(Foil) ?
                                    Foil : environment.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertSlope"));
                                environment.Terrain.TerrainObject.UnlockUpdate();
                            }
                            finally
                            {
                                if (viewsDisabled)
                                    document.EnableAllViewMans(true);
                            }
                        }
                    }
                }
            }

            // The base result is returned whatever the dialog outcome.
            return res;
        }

        public override BasePropertiesCollList Properties
        {
            get
            {
                // Each call wraps the single shared properties object in a new list.
                BasePropertiesCollList props = new BasePropertiesCollList();
                props.Add(this.props);
                return props;
            }
        }
    }
}
