/*
 * Draws the cursor for hole tools, both wall tools and ceiling tools. Draw3D places the
 * visualization object, along with its arrow and hole children, at the cursor point in 3D views,
 * but only while the tool has a wall or ceiling to insert into. Draw adds the standard cursor in
 * 2D views, and for wall tools whose hole already has a parent it also draws red measure lines
 * around the hole outline placed at the cursor point.
 */
using System.Drawing;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    /// <summary>
    /// Cursor für Loch im 2D- und 3D Bereich, falls tool Wall/CeilingTool
    /// ist und andere Cursor keine Koordinaten überhaupt ausgeben.
    /// </summary>
    public class HoleCursor : CursorStandard
    {             
        #region Konstruktor

        public HoleCursor(Tool Tool)
            : base(Tool, CursorType.Plus)
        {
        }

        #endregion


        public override void Draw3D(
            IViewMapGeo viewMap, 
            Vector3     point)
        {
            if (visuObject == null)
            {
                return;
            }

            ISceneNode arrowN = null;
            ISceneNode holeN  = null;
            
            // Child 0 is taken as the arrow and child 1 as the hole. Either one stays null when
            // the object has fewer children.
            if (visuObject.ChildCount > 0)
            {
                arrowN = visuObject.GetChild(0);
            }
            if (visuObject.ChildCount > 1)
            {
                holeN = visuObject.GetChild(1);
            }

            CeilingElementTool ceilTool = tool as CeilingElementTool;
            WallElementTool    wallTool = tool as WallElementTool;
            ViewMap3D          myVM     = viewMap as ViewMap3D;
            BaseHole           cH       = null;
            if (wallTool != null && wallTool.CursoringObject != null)
            {
                cH = wallTool.CursoringObject as BaseHole;
            }
            // The ceiling tool's hole is read after the wall tool's, so it wins whenever both
            // casts succeed.
            if (ceilTool != null && ceilTool.CursoringObject != null)
            {
                cH = ceilTool.CursoringObject as BaseHole;
            }

            if (myVM != null)
            {
                // Outside a 3D view, or when there is no wall and no ceiling to insert into, the
                // visualization is neither moved nor added, so no 3D cursor appears.
                if ((wallTool != null && wallTool.InsertionWall   != null) ||
                    (ceilTool != null && ceilTool.InsertionCeiling != null))
                {
                    // All transforms are reset before the rotation and move are applied, so
                    // repeated draws set an absolute placement and do not add each new offset to
                    // the last one.
                    visuObject.TransformControl.Reset();
                    if (arrowN != null)
                    {
                        arrowN.TransformControl.Reset();
                    }
                    if (holeN != null)
                    {
                        holeN.TransformControl.Reset();
                    }
                    if (cH != null)
                    {
                        // Without a hole object, the visualization is moved but not rotated.
                        visuObject.TransformControl.RotateZ(cH.RefNormalRotationZ);
                    }
                    visuObject.TransformControl.MoveTo(point + tool.ToggleOffset);
                    
                    myVM.AddVisuObject(visuObject);
                }
            }
        }
                  
        public override void Draw(
            Graphics    graphics,
            IViewMapGeo viewMap,
            Vector3     point)
        {
            // The standard cursor is always drawn first. The measure lines below are added only
            // for a wall tool whose hole has a parent, and only in a 2D view.
            base.Draw(graphics, viewMap, point);

            WallElementTool wallTool = tool as WallElementTool;

            if (wallTool == null)
            {
                return;
            }

            BaseHole hole = wallTool.CursoringObject as BaseHole;

            if (hole == null || hole.Parent == null)
            {
                return;
            }

            ViewMap2D vm = viewMap as ViewMap2D;

            if (vm == null)
            {
                return;
            }

            BaseHole iHole = hole;

            Poly2 rp = (Poly2)hole.Hull;
            // The hull is turned by the negative of the hole angle and then shifted to the cursor
            // point.
            rp.Rotate(Vector2.zeroVector, -hole.RefNormalRotationZ);
            rp.Translate(new Vector2(point));

            foreach (Line2 l in ((IShowMeasureLinesProvider)iHole).GetMeasuring(vm.ViewMan2D, new Poly3(rp), true))
            {
                // Lines shorter than 1e-05 are skipped.
                if (l.Length < 1e-05)
                {
                    continue;
                }
                // Each line is set off from the hole by a step count. An untagged line uses one
                // step, and an integer tag t uses t + 2 steps, so tag 0 sits two steps out.
                int monit = 1;
                if (l.Tag is int)
                    monit += (int)l.Tag + 1;

                // Each step is 15 pixels converted to world units through the distance per pixel.
                // Tag 0 therefore lies 30 screen pixels out at any zoom level.
                Line2 cl = new Line2(l.CreateParallel(vm.GetDistancePerPixel() * 15.0 * monit));
                Brush redbrush = Brushes.Red;

                graphics.DrawLine(Pens.Red, vm.ViewMan2D.ViewMap.WCtoDC(new Vector3(cl.p1)), vm.ViewMan2D.ViewMap.WCtoDC(new Vector3(cl.p2)));

                // The arrows and the measure text are drawn in red on the offset line, the same
                // colour as the line itself.
                DrawArrows2D(vm, graphics, new Line3(cl), redbrush, 12, true, false);
                DrawMeasureText(vm, graphics, new Line3(cl), null, Brushes.Red, false, true);
            }
        }
    }
}
