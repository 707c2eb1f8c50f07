/*
 * Draws the cursor for a midpoint construction tool in both 2D and 3D views. Both drawing paths
 * read the ToolMidPoint that owns this cursor and that tool's parent, a TorvolioTool3dUniversal.
 * When a start point has been taken and the parent has a P1, they mark the start point, the cursor
 * point and the midpoint between them, join the start point to the cursor, and join the parent's
 * P1 to that midpoint. Otherwise only the cursor point is marked. On each 3D draw, the cursor
 * flags are also copied from the parent's cursor.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Tools.PointConstruction;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using System;
using System.Drawing;

namespace DortaRo.Common.Tools.PointConstruction
{
    public class CursorMidPoint3D : Cursor3dUniversal
    {
        public CursorMidPoint3D(Tool tool) : base(tool) { }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw(graphics, viewMap, point);
        }

        protected override void Draw2DPrimitives(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            ToolMidPoint toolMidPoint = tool as ToolMidPoint;
            TorvolioTool3dUniversal toolRoofGeo = toolMidPoint.ParentTool as TorvolioTool3dUniversal;
            if (toolMidPoint != null && toolRoofGeo != null)
            {
                // The preview needs both a taken start point (Count > 0) and the parent's P1. The
                // midpoint is recomputed from StartPoint and the live cursor point on every
                // redraw, so it moves with the mouse.
                if (toolMidPoint.Count > 0 && toolRoofGeo.P1 != null)
                {
                    DrawSnap(graphics, viewMap, toolMidPoint.StartPoint);
                    DrawSnap(graphics, viewMap, toolMidPoint.StartPoint.MidPoint(point));
                    DrawSnap(graphics, viewMap, point);
                    DrawLine2D(toolMidPoint.StartPoint, point);

                    // This second line links the parent tool's P1 to the moving midpoint.
                    DrawLine2D(toolRoofGeo.P1, toolMidPoint.StartPoint.MidPoint(point));
                    DrawSnap(graphics, viewMap, toolRoofGeo.P1);
                }
                else
                {
                    DrawSnap(graphics, viewMap, point);
                }
            }
        }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw3D(viewMap, point);
        }

        protected override void Draw3DPrimitives(Vector3 point)
        {
            ToolMidPoint toolMidPoint = tool as ToolMidPoint;
            TorvolioTool3dUniversal toolRoofGeo = toolMidPoint.ParentTool as TorvolioTool3dUniversal;
            if (toolMidPoint != null && toolRoofGeo != null)
            {
                // The crosswire size is the parent's world snap radius, but never less than 0.05.
                // For example, a radius of 0.02 is drawn as 0.05, while 0.3 stays 0.3.
                double snapRadius = Math.Max(0.05, toolRoofGeo.GetWourldSnapRadius());
                // Copying the flags from the parent's cursor keeps this cursor's crosswire style
                // in step with it on every draw.
                CursorFlags = ((Cursor3dUniversal)toolRoofGeo.Cursor).CursorFlags;
                if (toolMidPoint.Count > 0 && toolRoofGeo.P1 != null)
                {
                    DrawCrosswire3D(toolMidPoint.StartPoint, snapRadius, new Color4(1.0, 0.0, 0.0));
                    DrawCrosswire3D(toolMidPoint.StartPoint.MidPoint(point), snapRadius, new Color4(1.0, 0.0, 0.0));
                    DrawCrosswire3D(null, snapRadius, point, point);

                    // The start-to-cursor segment is drawn in red. Setting ParentNode and adding
                    // the line to Lines3D attach it to this cursor's visual object.
                    Color4 red = new Color4(1.0, 0.0, 0.0);
                    ColoredLine3 coloredLine3 = new ColoredLine3();
                    coloredLine3.Line.p1.CopyValuesFrom(toolMidPoint.StartPoint);
                    coloredLine3.Line.p2.CopyValuesFrom(point);
                    coloredLine3.Color = red;
                    coloredLine3.Endless = false;
                    coloredLine3.ParentNode = visuObject;
                    visuObject.Lines3D.Add(coloredLine3);

                    // The P1-to-midpoint segment and the crosswire at P1 are drawn in green, which
                    // sets them apart from the red construction marks.
                    Color4 green = new Color4(0.0, 1.0, 0.0);
                    coloredLine3 = new ColoredLine3();
                    coloredLine3.Line.p1.CopyValuesFrom(toolRoofGeo.P1);
                    coloredLine3.Line.p2.CopyValuesFrom(toolMidPoint.StartPoint.MidPoint(point));
                    coloredLine3.Color = green;
                    coloredLine3.Endless = false;
                    coloredLine3.ParentNode = visuObject;
                    visuObject.Lines3D.Add(coloredLine3);
                    DrawCrosswire3D(toolRoofGeo.P1, snapRadius, green);
                }
                else
                {
                    DrawCrosswire3D(null, snapRadius, point, point);
                }
            }
        }
    }
}
