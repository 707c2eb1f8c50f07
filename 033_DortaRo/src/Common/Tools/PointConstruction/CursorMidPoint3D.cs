/*
 * Draws the preview cursor for a midpoint construction tool, in 2D and 3D. Once the midpoint tool
 * has a start point (Count > 0), it marks the start point, the cursor point and the midpoint
 * between them. It then draws a line from start to cursor and a second line from the parent tool's
 * anchor to that midpoint. Before that, only the cursor point is marked. In 3D, the crosswire size
 * and cursor flags come from the parent tool, which supplies the anchor.
 */
using Brivelin.CyCore.Tools.PointConstruction;
using Brivelin.CyCore.Tools;
using Brivelin.CyMath;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using System;
using System.Drawing;

namespace DortaRo.Common.Tools.PointConstruction {
    /// <summary>
    /// Shows the midpoint preview inside whichever parent tool started the midpoint tool.
    /// </summary>
    public class CursorMidPoint3D : Cursor3dUniversal {
        public CursorMidPoint3D(Tool tool)
          : base(tool) {
        }

        /// <summary>
        /// Only defers to the base implementation.
        /// </summary>
        override public void Draw(Graphics graphics, Brivelin.CyCore.IViewMapGeo viewMap, Vector3 point) {
            base.Draw(graphics, viewMap, point);
        }

        /// <summary>
        /// The 2D preview handles only a TorvolioTool3dUniversal parent; with any other parent,
        /// nothing is drawn here.
        /// </summary>
        override protected void Draw2DPrimitives(Graphics graphics, Brivelin.CyCore.IViewMapGeo viewMap, Vector3 point) {
            ToolMidPoint toolMidPoint = tool as ToolMidPoint;
            TorvolioTool3dUniversal parentTool = toolMidPoint.ParentTool as TorvolioTool3dUniversal;
            if (toolMidPoint != null) {
                if (parentTool != null) {
                    // Count > 0 means a start point has been picked; P1 is the parent's anchor
                    // that the second line starts from.
                    if (toolMidPoint.Count > 0) {
                        if (parentTool.P1 != null) {
                            DrawSnap(graphics, viewMap, toolMidPoint.StartPoint);
                            DrawSnap(graphics, viewMap, toolMidPoint.StartPoint.MidPoint(point));
                            DrawSnap(graphics, viewMap, point);
                            DrawLine2D(toolMidPoint.StartPoint, point);
                            // This second line joins the parent's anchor to the current midpoint,
                            // so it moves as the cursor moves.
                            DrawLine2D(parentTool.P1, toolMidPoint.StartPoint.MidPoint(point));
                            DrawSnap(graphics, viewMap, parentTool.P1);
                            // Returning here skips the fallback below, so the bare cursor mark is
                            // not drawn twice.
                            return;
                        }
                    }
                    // Fallback when no start point has been picked yet or the parent has no P1:
                    // only the cursor point is marked.
                    DrawSnap(graphics, viewMap, point);
                }
            }
        }

        /// <summary>
        /// Only defers to the base implementation.
        /// </summary>
        override public void Draw3D(Brivelin.CyCore.IViewMapGeo viewMap, Vector3 point) {
            base.Draw3D(viewMap, point);
        }

        override protected void Draw3DPrimitives(Vector3 point) {
            ToolMidPoint toolMidPoint = tool as ToolMidPoint;
            // Two parent kinds are handled: a universal TORVOLIO tool supplies its anchor as P1, a
            // dragging tool as CurrentPoint.
            if (toolMidPoint.ParentTool is TorvolioTool3dUniversal) {
                TorvolioTool3dUniversal parentTool = toolMidPoint.ParentTool as TorvolioTool3dUniversal;
                if (toolMidPoint != null && parentTool != null) {
                    // The crosswire is never smaller than 0.05 world units: a snap radius of 0.02
                    // gives 0.05, while 0.3 stays 0.3.
                    double CrosswireSize = Math.Max(0.05, parentTool.GetWorldSnapRadius());
                    // Copies the parent cursor's flags on every draw, so this cursor shows the
                    // same optional parts as the parent's. The cast requires the parent's Cursor
                    // to be a Cursor3dUniversal.
                    CursorFlags = ((Cursor3dUniversal)parentTool.Cursor).CursorFlags;
                    if (toolMidPoint.Count > 0) {
                        if (parentTool.P1 != null) {
                            DrawCrosswire3D(toolMidPoint.StartPoint, CrosswireSize, new Color4(1, 0, 0));
                            DrawCrosswire3D(toolMidPoint.StartPoint.MidPoint(point), CrosswireSize, new Color4(1, 0, 0));
                            // Marks the cursor point itself, passing no plane and using the point
                            // as both positions.
                            DrawCrosswire3D((PlanePN)null, CrosswireSize, point, point);
                            Color4 lineColor = new Color4(1, 0, 0);
                            ColoredLine3 line = new ColoredLine3();
                            line.Line.p1.CopyValuesFrom(toolMidPoint.StartPoint);
                            line.Line.p2.CopyValuesFrom(point);
                            line.Color = lineColor;
                            line.Endless = false;
                            // Each line is parented to this cursor's visual object and added to
                            // its Lines3D list, so it is drawn with the cursor.
                            line.ParentNode = visuObject;
                            int i2 = visuObject.Lines3D.Add(line);
                            // The anchor-to-midpoint line is green, and the anchor crosswire below
                            // uses the same color; the start-to-cursor line and its marks are red.
                            lineColor = new Color4(0, 1, 0);
                            line = new ColoredLine3();
                            line.Line.p1.CopyValuesFrom(parentTool.P1);
                            line.Line.p2.CopyValuesFrom(toolMidPoint.StartPoint.MidPoint(point));
                            line.Color = lineColor;
                            line.Endless = false;
                            line.ParentNode = visuObject;
                            int i3 = visuObject.Lines3D.Add(line);
                            DrawCrosswire3D(parentTool.P1, CrosswireSize, lineColor);
                            return;
                        }
                    }
                    // Reached when no start point exists or P1 is null: only the cursor crosswire
                    // is drawn.
                    DrawCrosswire3D((PlanePN)null, CrosswireSize, point, point);
                }
            }
            else if (toolMidPoint.ParentTool is ToolDragging) {
                ToolDragging parentTool = toolMidPoint.ParentTool as ToolDragging;
                if (parentTool != null) {
                    double CrosswireSize = Math.Max(0.05, parentTool.GetWorldSnapRadius());
                    CursorFlags = ((Cursor3dUniversal)parentTool.Cursor).CursorFlags;
                    if (toolMidPoint.Count > 0) {
                        DrawCrosswire3D(toolMidPoint.StartPoint, CrosswireSize, new Color4(1, 0, 0));
                        DrawCrosswire3D(toolMidPoint.StartPoint.MidPoint(point), CrosswireSize, new Color4(1, 0, 0));
                        DrawCrosswire3D((PlanePN)null, CrosswireSize, point, point);
                        Color4 lineColor = new Color4(1, 0, 0);
                        ColoredLine3 line = new ColoredLine3();
                        line.Line.p1.CopyValuesFrom(toolMidPoint.StartPoint);
                        line.Line.p2.CopyValuesFrom(point);
                        line.Color = lineColor;
                        line.Endless = false;
                        line.ParentNode = visuObject;
                        int i2 = visuObject.Lines3D.Add(line);
                        lineColor = new Color4(0, 1, 0);
                        line = new ColoredLine3();
                        line.Line.p1.CopyValuesFrom(parentTool.CurrentPoint);
                        line.Line.p2.CopyValuesFrom(toolMidPoint.StartPoint.MidPoint(point));
                        line.Color = lineColor;
                        line.Endless = false;
                        line.ParentNode = visuObject;
                        int i3 = visuObject.Lines3D.Add(line);
                        DrawCrosswire3D(parentTool.CurrentPoint, CrosswireSize, lineColor);
                    }
                    else
                        DrawCrosswire3D((PlanePN)null, CrosswireSize, point, point);
                }
            }
        }
    }
}
