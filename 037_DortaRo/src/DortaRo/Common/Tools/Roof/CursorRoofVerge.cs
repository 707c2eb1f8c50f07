/*
 * Cursor for ToolRoofVerge. In 2D, at click step 0 it outlines the roof surface under the cursor;
 * at later steps it draws the tool's CursorLines. In 3D it fills the tool's CursorPolyList as
 * slabs and adds CursorLines as finite segments. Any other tool type draws nothing.
 */
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using System.Drawing;

namespace DortaRo.Common.Tools.Roof
{
    public class CursorRoofVerge : Cursor3dUniversal
    {
        public CursorRoofVerge(Torvolio.CyCore.Tools.Tool tool) : base(tool) { }

        protected override void Draw2DPrimitives(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            ToolRoofVerge tool = this.Tool as ToolRoofVerge;
            if (tool == null) return;

            if (tool.ClickStep == 0)
            {
                DrawRoofSurface2D(tool, point);
            }
            else
            {
                // These lines are drawn exactly as the given segments, without being closed into
                // outlines.
                foreach (Line3 line in tool.CursorLines)
                {
                    DrawLine2D(line.p1, line.p2);
                }
            }
        }

        protected override void Draw3DPrimitives(Vector3 point)
        {
            ToolRoofVerge tool = this.Tool as ToolRoofVerge;
            if (tool == null) return;

            // A light direction pointing straight up along +z is used for the slab fills.
            Vector3 fillLightDirection = new Vector3(0.0, 0.0, 1.0);

            foreach (Poly3 poly in tool.CursorPolyList)
            {
                LocalDrawSlab3D(poly, fillLightDirection, null);
            }

            foreach (Line3 line in tool.CursorLines)
            {
                LocalDraw3DLine(line, null);
            }
        }

        /// <summary>
        /// A null Color leaves the default color of the new ColoredLine3. The endpoint values are
        /// copied in, so the segment holds its own coordinates, and it is attached to this cursor's
        /// visual object.
        /// </summary>
        private void LocalDraw3DLine(Line3 line, Color4 Color)
        {
            ColoredLine3 cl3 = new ColoredLine3();
            if (Color != null) cl3.Color = Color;
            cl3.Line.p1.CopyValuesFrom(line.p1);
            cl3.Line.p2.CopyValuesFrom(line.p2);
            cl3.Endless = false;
            cl3.ParentNode = visuObject;
            visuObject.Lines3D.Add(cl3);
        }
    }
}
