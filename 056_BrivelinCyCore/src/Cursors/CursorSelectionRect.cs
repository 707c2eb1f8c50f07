namespace Brivelin.CyCore.Cursors
{
    using System.Drawing;
    using Brivelin.CyMath;
    using Brivelin.CyCore.Messages;
    using Brivelin.CyMath.Collections;
    using Brivelin.CyCore.Tools;
    using Brivelin.CyCore.Collections;
    using Brivelin.CyVisu.Public;

    /// <summary>
    /// Cursor for selection rectangle
    /// </summary>
    public class CursorSelectionRect : Cursor
    {
        public CursorSelectionRect (Tool Tool) : base (Tool)
    {
    }
        /// <summary>
        /// Draws an XOR rectangle from the select tool's first point to the cursor.
        /// </summary>
        public override void Draw (Graphics graphics, IViewMapGeo viewMap, Vector3 point)
    {
        Point p2 = viewMap.WCtoDC (point);
            
        using (GdiXorDrawing gdixor = new GdiXorDrawing (graphics, this.lineWidth, this.lineColor))
        {
                ToolSelect sT = this.Tool as ToolSelect;
                if (sT != null) {
                    switch(sT.State)
                    {
                        default:
                            // Assumes FirstPoint is already set whenever this cursor is drawn.
                            Point p1 = viewMap.WCtoDC (sT.FirstPoint);
                            gdixor.DrawRectangle (p1, p2);
                            break;
                    }
                }
        }
    }
}
}
