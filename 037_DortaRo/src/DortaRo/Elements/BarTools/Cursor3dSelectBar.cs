using System;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using DortaRo.Common.Tools;
using FenviVan.MelvaTix.Elements;

namespace DortaRo.Elements.BarTools
{
    /// <summary>
    /// Cursor of the bar and plane selection tools: shows the bars picked so far as boxes (with an
    /// arrow on their end for boxArrow) and, with the plane flag, the picked planes and the surface
    /// under the cursor. The selecting tool refills it with ClearBars/AddBar and
    /// ClearPlanes/AddPlane after every pick.
    /// </summary>
    public class Cursor3dSelectBar : Cursor3dUniversal
    {
        /// <summary>
        /// What the cursor shows; boxed by default.
        /// </summary>
        public Cursor3dSelectBarFlags cursorFlags = Cursor3dSelectBarFlags.boxed;

        private readonly List<IBarNcBaseElement> bars = new List<IBarNcBaseElement>();
        private readonly List<Triangle3List> planes = new List<Triangle3List>();

        public Cursor3dSelectBar(Tool tool)
            : base(tool)
        {
            // The previews of the universal cursor are not used; this cursor draws its own.
            this.CursorFlags = Cursor3dUniversalFlags.none;
        }

        public void ClearBars()
        {
            bars.Clear();
        }

        public void AddBar(IBarNcBaseElement bar)
        {
            if (bar != null && !bars.Contains(bar))
                bars.Add(bar);
        }

        public void ClearPlanes()
        {
            planes.Clear();
        }

        public void AddPlane(Triangle3List triangles)
        {
            if (triangles != null)
                planes.Add(triangles);
        }

        /// <summary>
        /// Plan view: the outline of each picked bar's box seen from above.
        /// </summary>
        protected override void Draw2DPrimitives(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw2DPrimitives(graphics, viewMap, point);
            if (!FlagSet.AnyFlagsSet(cursorFlags, Cursor3dSelectBarFlags.boxed | Cursor3dSelectBarFlags.boxArrow))
                return;
            TorvolioTool3dUniversal theTool = this.Tool as TorvolioTool3dUniversal;
            if (theTool != null)
            {
                this.lineColor = theTool.CursorLineColor;
                this.lineWidth = theTool.CursorLineWidth;
            }
            foreach (IBarNcBaseElement bar in bars)
            {
                Matrix34 m;
                Vector3 size;
                if (!bar.GetBoxParameter(out m, out size))
                    continue;
                // Corners of the box's top face (local x along the bar, y centred on the axis).
                Vector3 p1 = m.MultPoint(new Vector3(0, -0.5 * size.y, 0));
                Vector3 p2 = m.MultPoint(new Vector3(size.x, -0.5 * size.y, 0));
                Vector3 p3 = m.MultPoint(new Vector3(size.x, 0.5 * size.y, 0));
                Vector3 p4 = m.MultPoint(new Vector3(0, 0.5 * size.y, 0));
                DrawLine2D(p1, p2);
                DrawLine2D(p2, p3);
                DrawLine2D(p3, p4);
                DrawLine2D(p4, p1);
            }
        }

        /// <summary>
        /// 3D view: the picked bars as red boxes (yellow arrow on their end for boxArrow), the
        /// picked planes and the surface under the cursor in green for the plane flag.
        /// </summary>
        protected override void Draw3DPrimitives(Vector3 point)
        {
            base.Draw3DPrimitives(point);
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dSelectBarFlags.boxed | Cursor3dSelectBarFlags.boxArrow))
            {
                // DrawBarEle3D reads the universal flags, so they are set for the bars only.
                Cursor3dUniversalFlags keep = this.CursorFlags;
                this.CursorFlags = Cursor3dUniversalFlags.barEle;
                if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dSelectBarFlags.boxArrow))
                    this.CursorFlags |= Cursor3dUniversalFlags.barEleArrowOnEnd;
                try
                {
                    foreach (IBarNcBaseElement bar in bars)
                    {
                        Matrix34 m;
                        Vector3 size;
                        if (bar.GetBoxParameter(out m, out size))
                            DrawBarEle3D(m, size);
                    }
                }
                finally
                {
                    this.CursorFlags = keep;
                }
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dSelectBarFlags.plane))
            {
                foreach (Triangle3List triangles in planes)
                {
                    foreach (Triangle3 t in triangles)
                    {
                        nodeGreen.AddVertex(t.p1, new Vector2(t.p1.x, t.p1.y));
                        nodeGreen.AddVertex(t.p2, new Vector2(t.p2.x, t.p2.y));
                        nodeGreen.AddVertex(t.p3, new Vector2(t.p3.x, t.p3.y));
                        nodeGreen.AddFace();
                    }
                }
                TorvolioTool3dUniversal theTool = this.Tool as TorvolioTool3dUniversal;
                if (theTool != null)
                    DrawSurfaceUnderCursor3D(theTool, point);
            }
        }
    }
}
