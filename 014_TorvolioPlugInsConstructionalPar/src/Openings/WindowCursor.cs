/*
 * Draws the insertion cursor for a window placed with a WallElementTool. In 3D it reshapes and
 * places a preview model at the cursor point. In 2D it draws red dimension lines around the window
 * outline. Both paths read the window under construction from the tool's CursoringObject and
 * return without drawing when the tool, window or view type does not match. The 3D path treats
 * child 0 of the preview model as the frame and child 1 as the left wing.
 */
using System.Drawing;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    public class WindowCursor : CursorStandard
    {
        public WindowCursor(Tool Tool)
            : base(Tool, CursorType.CreateObject)
        { }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            // Nothing can be drawn until a preview model has been assigned. A missing child only
            // skips the steps that use it.
            if (visuObject == null)
                return;

            ISceneNode frame = null;
            ISceneNode leftWing = null;
            if (visuObject.ChildCount > 0)
                frame = visuObject.GetChild(0);
            if (visuObject.ChildCount > 1)
                leftWing = visuObject.GetChild(1);

            WallElementTool WETool = tool as WallElementTool;
            ViewMap3D vm3D = viewMap as ViewMap3D;
            
            BaseWindow window = null;
            BaseWindowProperties wprop = null;
            if (WETool != null && WETool.CursoringObject != null)
            {
                window = WETool.CursoringObject as BaseWindow;
                if (window != null)
                    wprop = window.WindowProps;
            }

            // The preview is added only in a 3D view while the tool has a wall to insert into;
            // otherwise it is not shown on this call.
            if (vm3D != null && WETool != null && WETool.InsertionWall != null)
            {
                // transform cursor
                visuObject.TransformControl.Reset();
                if (frame != null) 
                    frame.TransformControl.Reset();
                if (leftWing != null) 
                    leftWing.TransformControl.Reset();
                // Only the frame is stretched from the model's own size to the requested size,
                // with depth kept at 1. For example, a Width of 1.2 over a model x size of 0.6
                // scales x by 2. The left wing is reset but never scaled.
                if (frame != null && wprop != null && window.ObjectSize != null)
                    frame.TransformControl.ScaleBy(wprop.Width / window.ObjectSize.x, 
                                                   1.0, 
                                                   wprop.Height / window.ObjectSize.z);
                if (window != null)
                    visuObject.TransformControl.RotateZ(window.RefNormalRotationZ);
                visuObject.TransformControl.MoveTo(point + tool.ToggleOffset);

                vm3D.AddVisuObject(visuObject);
            }
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw(graphics, viewMap, point);

            WallElementTool WETool = tool as WallElementTool;
            if (WETool == null)
                return;

            BaseWindow window = WETool.CursoringObject as BaseWindow;
            if (window == null || window.Parent == null)
                return;

            ViewMap2D viewMap2D = viewMap as ViewMap2D;
            if (viewMap2D == null)
                return;

            IShowMeasureLinesProvider showMeasProv = window;
            window.Transformation.ExtractTranslate();
            Poly2 dimPoly = (Poly2)window.Hull;
            // The hull is turned back by the window's reference rotation about the origin and then
            // moved to the cursor point, so the measured outline sits under the cursor.
            dimPoly.Rotate(Vector2.zeroVector, -window.RefNormalRotationZ);
            dimPoly.Translate(new Vector2(point));
            Torvolio.CyMath.Collections.Line2List measLines = showMeasProv.GetMeasuring(viewMap2D.ViewMan2D, new Poly3(dimPoly), true);
            foreach (Line2 line in measLines)
            {
                // Zero-length lines are skipped because they would give no direction for the
                // parallel offset or the arrows.
                if (line.Length >= 0.00001)
                {
                    // A line without an int Tag is drawn 15 pixels away. A Tag of n moves it out
                    // to 15 × (n + 2) pixels, so Tag 0 lands at 30 and Tag 1 at 45, which keeps
                    // tagged rows apart.
                    int offset = 1;
                    if (line.Tag is int)
                        offset += (int)line.Tag + 1;

                    Line2 dimLine = new Line2(line.CreateParallel(viewMap2D.GetDistancePerPixel() * 15 * offset));

                    using (var colorSolid = new SolidBrush(Color.Red))
                    {
                        graphics.DrawLine(Pens.Red, viewMap2D.ViewMan2D.ViewMap.WCtoDC(new Vector3(dimLine.p1)),
                            viewMap2D.ViewMan2D.ViewMap.WCtoDC(new Vector3(dimLine.p2)));
                        DrawArrows2D(viewMap2D, graphics, new Line3(dimLine), colorSolid, 12, true, false);
                    }
                    DrawMeasureText(viewMap2D, graphics, new Line3(dimLine), null, Brushes.Red, false, true);
                }
            }
        }
    }
}
