/*
 * Draws the cursor for the plant-hole removal tool. In 2D it outlines the polygon the tool holds
 * for the current view; in 3D it shows the tool's cursor solid at the tool's stored position. Both
 * draw methods read state from the tool only when it is a ToolRemovePlantHole, and otherwise fall
 * back to base drawing at the zero vector.
 */
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyMath;
using Torvolio.CyCore.Tools;

namespace Torvolio.PlugIns.SolarPlants
{
    public class CursorChoosePlantHole : Cursor
    {
        #region Static Members

        #endregion

        #region Constructor

        public CursorChoosePlantHole(Tool tool)
        : base(tool)
        {
            this.lineColor = Color.Green;
            this.lineWidth = 2;
            this.CreateDefaultCursor3D();
        }
        #endregion

        #region Methods
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            ToolRemovePlantHole hole = this.tool as ToolRemovePlantHole;
            if (hole != null && hole.ViewMapPolys.ContainsKey(viewMap))
            {
                // Lines are replaced only when the tool has an entry for this view; otherwise the
                // lines from the previous draw stay.
                this.Lines3DClear();
                Poly3 poly3 = hole.ViewMapPolys[viewMap];
                if (poly3 != null)
                    this.lines3D.AddRange(poly3.GetEdges());
            }
            base.Draw(graphics, viewMap, Vector3.zeroVector);
        }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            this.ClearCursor3D();

            ToolRemovePlantHole hole = tool as ToolRemovePlantHole;

            if(hole != null && hole.CursorSolid != null)
                this.DrawSolid3D(hole.CursorSolid, null);

            // The base places the 3D cursor at the tool's stored solid position, not at the mouse
            // point.
            base.Draw3D(viewMap, hole != null ? hole.CursorSolidPos : Vector3.zeroVector);
        }

        #endregion

        #region Events

        #endregion

        #region Inner Classes

        #endregion
    }
}
