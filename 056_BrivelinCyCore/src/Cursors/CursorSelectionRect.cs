/*
 * Draws a selection rectangle from the select tool's first point to the current cursor point, in
 * every state of that tool; with any other tool it draws nothing.
 */
namespace Torvolio.CyCore.Cursors
{
    using System.Drawing;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyVisu.Public;

    /// <summary>
    /// Cursor for selection rectangle
    /// </summary>
    public class CursorSelectionRect : Cursor
    {
        public CursorSelectionRect (Tool Tool) : base (Tool)
    {
    }
        public override void Draw (Graphics graphics, IViewMapGeo viewMap, Vector3 point)
    {
        // The cursor point is converted before the tool check, so it is computed even when nothing
        // is drawn.
        Point p2 = viewMap.WCtoDC (point);
            
        using (GdiXorDrawing gdixor = new GdiXorDrawing (graphics, this.lineWidth, this.lineColor))
        {
                ToolSelect sT = this.Tool as ToolSelect;
                if (sT != null) {
                    switch(sT.State)
                    {
                        default:
                            // The first point is converted in every state, so the select tool
                            // needs a first point whenever this cursor is drawn.
                            Point p1 = viewMap.WCtoDC (sT.FirstPoint);
                            gdixor.DrawRectangle (p1, p2);
                            break;
                    }
                }
        }
    }
}
}
