/*
 * Draws the door placement preview for a WallElementTool whose cursoring object is a BaseDoor. In
 * 3D views it resets the transforms of the visualization group and of its child nodes. It then
 * scales the first child to the door's final dimensions and the second to its width and height.
 * Finally it rotates the group to the wall normal and moves it to the point plus the toggle
 * offset. In 2D views it draws the standard cursor, then red measure lines with arrows and text
 * around the door hull placed at the pointer.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    public class DoorCursor : CursorStandard
    {
        public DoorCursor(Tool tool) : base(tool, CursorType.None)
        {
        }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            if (this.visuObject == null)
            {
                return;
            }
            ISceneNode sceneNode = null;
            ISceneNode sceneNode2 = null;
            ISceneNode sceneNode3 = null;
            // Children are chosen by index. The first is scaled to the final dimensions. The
            // second is used only when there are at least three children. The last, when there is
            // more than one, is only reset. With exactly two children, sceneNode3 is child 1 and
            // sceneNode2 stays null.
            if (this.visuObject.ChildCount > 0)
            {
                sceneNode = this.visuObject.GetChild(0);
            }
            if (this.visuObject.ChildCount > 2)
            {
                sceneNode2 = this.visuObject.GetChild(1);
            }
            if (this.visuObject.ChildCount > 1)
            {
                sceneNode3 = this.visuObject.GetChild(this.visuObject.ChildCount - 1);
            }
            WallElementTool wallElementTool = this.tool as WallElementTool;
            ViewMap3D viewMap3D = viewMap as ViewMap3D;
            BaseDoor baseDoor = null;
            BaseDoorProperties doorProps = null;
            if (wallElementTool != null && wallElementTool.CursoringObject != null)
            {
                baseDoor = (wallElementTool.CursoringObject as BaseDoor);
                if (baseDoor != null)
                {
                    doorProps = baseDoor.DoorProps;
                }
            }
            // Nothing is drawn unless the view is a ViewMap3D and the tool has an insertion wall.
            if (viewMap3D == null || wallElementTool == null || wallElementTool.InsertionWall == null)
            {
                return;
            }
            // Transforms are reset on every draw, so the scale, rotation and move below do not
            // accumulate from earlier frames.
            this.visuObject.TransformControl.Reset();
            if (sceneNode != null)
            {
                sceneNode.TransformControl.Reset();
            }
            if (sceneNode2 != null)
            {
                sceneNode2.TransformControl.Reset();
            }
            if (sceneNode3 != null)
            {
                sceneNode3.TransformControl.Reset();
            }
            // Scale factors are final size divided by the modelled ObjectSize, with y left at 1;
            // num3 raises the node on z. For example, a final width of 1.0 over an ObjectSize.x of
            // 0.8 gives a factor of 1.25.
            if (sceneNode != null && doorProps != null && baseDoor.ObjectSize != null)
            {
                double num;
                double num2;
                double num3;
                doorProps.GetFinalObjectDimensions(out num, out num2, out num3);
                sceneNode.TransformControl.ScaleBy(num / baseDoor.ObjectSize.x, 1.0, num2 / baseDoor.ObjectSize.z);
                sceneNode.TransformControl.MoveBy(0.0, 0.0, num3);
            }
            if (sceneNode2 != null && doorProps != null && baseDoor.ObjectSize != null)
            {
                sceneNode2.TransformControl.ScaleBy(doorProps.Width / baseDoor.ObjectSize.x, 1.0, doorProps.Height / baseDoor.ObjectSize.z);
            }
            if (baseDoor != null)
            {
                this.visuObject.TransformControl.RotateZ(baseDoor.RefNormalRotationZ);
            }
            this.visuObject.TransformControl.MoveTo(point + this.tool.ToggleOffset);
            viewMap3D.AddVisuObject(this.visuObject);
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw(graphics, viewMap, point);
            WallElementTool wallElementTool = this.tool as WallElementTool;
            if (wallElementTool == null)
            {
                return;
            }
            BaseDoor baseDoor = wallElementTool.CursoringObject as BaseDoor;
            // Measure lines are drawn only for a door that already has a parent.
            if (baseDoor == null || baseDoor.Parent == null)
            {
                return;
            }
            ViewMap2D viewMap2D = viewMap as ViewMap2D;
            if (viewMap2D == null)
            {
                return;
            }
            BaseDoor anElement = baseDoor;
            baseDoor.Transformation.ExtractTranslate();
            // The hull is rotated back by the door's normal rotation and translated to the pointer
            // before the measure lines are computed from it.
            Poly2 poly = (Poly2)baseDoor.Hull;
            poly.Rotate(Vector2.zeroVector, -baseDoor.RefNormalRotationZ);
            poly.Translate(new Vector2(point));
            Torvolio.CyMath.Collections.Line2List measuring = ((IShowMeasureLinesProvider)anElement).GetMeasuring(viewMap2D.ViewMan2D, new Poly3(poly), true);
            for (int i = 0; i < measuring.Count; i++)
            {
                Line2 aLine = measuring[i];
                // Lines shorter than 1e-5 are skipped.
                if (aLine.Length >= 1E-05)
                {
                    int num = 1;
                    if (aLine.Tag is int)
                    {
                        num += (int)aLine.Tag + 1;
                    }
                    Line2 line = new Line2(aLine.CreateParallel(viewMap2D.GetDistancePerPixel() * 15.0 * (double)num));
                    // This brush fills only the arrowheads and is disposed once they are drawn.
                    Brush brush = new SolidBrush(Color.Red);
                    graphics.DrawLine(Pens.Red, viewMap2D.ViewMan2D.ViewMap.WCtoDC(new Vector3(line.p1)), viewMap2D.ViewMan2D.ViewMap.WCtoDC(new Vector3(line.p2)));
                    base.DrawArrows2D(viewMap2D, graphics, new Line3(line), brush, 12, true, false);
                    brush.Dispose();
                    Cursor.DrawMeasureText(viewMap2D, graphics, new Line3(line), null, Brushes.Red, false, true);
                }
            }
        }
    }
}
