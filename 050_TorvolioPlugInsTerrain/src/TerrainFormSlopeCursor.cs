using System;

using System.Drawing;

using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;

namespace Torvolio.Plugins.Terrain
{
	/// <summary>
	/// This is a Cursor for the tools used for the TerrainFormSlope element.
	/// </summary> 
	public class TerrainFormSlopeCursor : Cursor
	{
        /// <summary>
        /// This function is the constructor of the TerrainFormSlopeCursor Cursor.
        /// </summary>
        /// <param name="Tool">This is the Tool the cursor is used with.</param>
        public TerrainFormSlopeCursor(Tool Tool) : base(Tool)
        {
        }
        
        /// <summary>
        /// This function draws the cursor statically as static geometry by 
        /// including the Cursor into the scene or by drawing it dynamically as 
        /// overlay graphics to exist on top of the scene.
        /// </summary>
        /// <param name="graphics">This is a Graphics the cursor is drawn on.</param>
        /// <param name="viewMap">This is the ViewMap the scene and thus the cursor
        /// is viewed and visualized through. The viewMap handles the geometric 
        /// mapping and world to device coordinate transformation.</param>
        /// <param name="point">This is the point of the cursor in world coordinates.</param>
        public override void Draw(Graphics graphics, IViewMapGeo viewMap,
             Vector3 point)
        {
            Point DCPos = viewMap.WCtoDC(point);
            // The static rectangle preview is drawn only while a ToolNPoints has at least one
            // point; the crosshair below is always drawn.
            if(Tool as ToolNPoints != null && ((ToolNPoints)Tool).Points.Count > 0)
            {
                // static 2d and 3d cursor
                Lines3D.Clear();
                ToolNPoints tool = (ToolNPoints)Tool;
                // With one point placed, the rectangle follows the cursor position as its opposite
                // corner.
                if(tool.Points.Count == 1)
                {
                    Vector3 pt1 = tool.Points[0];
                    Vector3 pt2 = point;
                    Lines3DAddLine(new Line3(pt1.x, pt1.y, 0, pt1.x, pt2.y, 0));
                    Lines3DAddLine(new Line3(pt1.x, pt2.y, 0, pt2.x, pt2.y, 0));
                    Lines3DAddLine(new Line3(pt2.x, pt2.y, 0, pt2.x, pt1.y, 0));
                    Lines3DAddLine(new Line3(pt2.x, pt1.y, 0, pt1.x, pt1.y, 0));
                }
                else if(tool.Points.Count == 2)
                {
                    Vector3 pt1 = tool.Points[0];
                    Vector3 pt2 = tool.Points[1];
                    Lines3DAddLine(new Line3(pt1.x, pt1.y, 0, pt1.x, pt2.y, 0));
                    Lines3DAddLine(new Line3(pt1.x, pt2.y, 0, pt2.x, pt2.y, 0));
                    Lines3DAddLine(new Line3(pt2.x, pt2.y, 0, pt2.x, pt1.y, 0));
                    Lines3DAddLine(new Line3(pt2.x, pt1.y, 0, pt1.x, pt1.y, 0));

                    // Despite their names, sizeX and sizeY hold the minimum corner, while
                    // sizeWidth and sizeHeight hold the extents.
                    double sizeX = Math.Min(pt1.x, tool.Points[1].x);
                    double sizeY = Math.Min(pt1.y, tool.Points[1].y);
                    
                    double sizeWidth = Math.Abs(pt2.x-tool.Points[0].x);
                    double sizeHeight = Math.Abs(pt2.y-tool.Points[0].y); 

                    Vector3 center = new Vector3(sizeX+sizeWidth/2, sizeY+sizeHeight/2, 0);
                    Vector3 targetCenter = new Vector3();
                    
                    // The arrow runs along whichever axis the cursor is farther from the centre
                    // on, from the opposite edge to the edge nearest the cursor. For a rect
                    // (0,0)-(4,2) with the cursor at (10,1), it runs from (0,1) to (4,1).
                    if(Math.Abs(center.x - point.x) > Math.Abs(center.y - point.y))
                    {
                        targetCenter.x = point.x > center.x ? sizeX + sizeWidth : sizeX;
                        targetCenter.y = center.y;
                        // The arrow start is moved to the opposite edge only after targetCenter is
                        // computed, because the comparison needs the original centre.
                        center.x = point.x > center.x ? sizeX : sizeX + sizeWidth;
                    }
                    else
                    {
                        targetCenter.x = center.x;
                        targetCenter.y = point.y > center.y ? sizeY + sizeHeight : sizeY;
                        center.y = point.y > center.y ? sizeY : sizeY + sizeHeight;
                    }
                    Line3 line = new Line3(center, targetCenter);
                    Lines3DAddLine(line);
                    Vector3 dirVec = line.GetDirection(true);
                    // The head is 0.25 world units back from the tip and 0.25 to each side,
                    // perpendicular in the XY plane. Its size is fixed in world units, not scaled
                    // with the rectangle.
                    Vector3 arrowVec = dirVec.CrossProduct(Vector3.unitZ) * 0.25;
                    Vector3 tip = line.p2 - dirVec * 0.25 + arrowVec;
                    Vector3 tipOther = line.p2 - dirVec * 0.25 - arrowVec;
                    Lines3DAddLine(new Line3(targetCenter, tip));
                    Lines3DAddLine(new Line3(targetCenter, tipOther));
                    Lines3DAddLine(new Line3(tip, tipOther));
                }
                // The lines are already in world coordinates, so a zero offset is passed.
                base.Draw(graphics, viewMap, new Vector3());
            }
            // dynamic xor drawing
            using(GdiXorDrawing Dynamic = new GdiXorDrawing(graphics))
            {
                // The crosshair arms are 10 device pixels long. XOR drawing lets a second draw at
                // the same spot erase them.
                Point vert1 = new Point(DCPos.X, DCPos.Y-10);
                Point vert2 = new Point(DCPos.X, DCPos.Y+10);
                Dynamic.DrawLine(vert1, vert2);
                vert1.X = DCPos.X-10;
                vert1.Y = DCPos.Y;
                vert2.X = DCPos.X+10;
                vert2.Y = DCPos.Y;
                Dynamic.DrawLine(vert1, vert2);
            }
        }
    }
}
