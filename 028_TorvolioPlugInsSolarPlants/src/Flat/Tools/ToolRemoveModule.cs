/*
 * Toggles whether a single grid field of a solar area is used for a module. As the cursor moves
 * over the first update view, cursorModifyObject finds the area and grid field under it and stores
 * both. It outlines the field in world coordinates when the field is ignored or holds a module. A
 * click then flips the stored field's IgnoreField flag and rebuilds the area.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Flat.Cursors;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    public class ToolRemoveModule : ToolOnePoint
    {
        private BaseSolarArea area;
        private GridIndex gridIndex;

        public ToolRemoveModule(Document doc, BFoil foil) : base(doc, foil, string.Empty, null, ExclusiveMode.DoNotKillFormerTool)
        {
            restrictToWorkingPlane = false;
            cursor = new CursorEditModule(this);
        }

        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);

            // Only the first update view recomputes the hit, so the stored area and field come
            // from that view.
            if (viewMap != document.FirstUpdatViewMap)
                return;

            cursorModifyObject();
        }

        public override void SetStatusbarText()
        {
            Application.StatusbarText = Strings.strStatusToolChoosePanel;
        }

        protected override Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);

            // Requires both a hit area and a valid field index; neither is set when the cursor is
            // off every area.
            if (area == null || !gridIndex.IsValid) 
                return Result.Idle;

            var wasInitialized = area.InitializeUpdate();
            try
            {
                // An ignored field becomes usable again and a used field becomes ignored. The
                // method returns Idle in every case.
                area.Props.Grid.Fields[gridIndex.Index0, gridIndex.Index1].IgnoreField = !area.Props.Grid
                    .Fields[gridIndex.Index0, gridIndex.Index1].IgnoreField;
                area.Rebuild(false);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                area.FinalizeUpdate(wasInitialized);
            }

            return Result.Idle;
        }

        private void cursorModifyObject()
        {
            if (!(cursor is CursorEditModule cem))
                return;

            var viewMap = currentViewMap as IViewMapGeo;
            if (viewMap == null)
                return;

            // The old outline, area and index are cleared first, so a cursor off every area leaves
            // nothing to toggle.
            cem.Lines3DClear();
            area = null;
            gridIndex.Invalidate();

            try
            {
                area = viewMap.ObjectUnderCursor(currentPoint, SolarPlants.Flat3DDetectionArgs) as BaseSolarArea;
                if (area == null) 
                    return;

                var grid = area.Props.Grid;
                gridIndex = grid.GetGridFieldIndex(currentPoint);
                if (!grid.Fields[gridIndex.Index0, gridIndex.Index1].IgnoreField && 
                    !grid.Fields[gridIndex.Index0, gridIndex.Index1].PlaceModule)
                    return;

                var poly = new Poly3(grid.GetGridFieldPoly(gridIndex));
                // The field polygon is in grid-local coordinates and is moved to world space
                // before it is drawn.
                poly.Transform(grid.LocalToWorldTransformation);
                cem.Lines3DAddPoly(poly);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }
    }
}
