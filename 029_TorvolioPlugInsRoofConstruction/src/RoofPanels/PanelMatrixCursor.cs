/*
 * Builds and places the 3D preview for placing a grid of solar panels. RebuildCursor3D takes the
 * tool's cursoring panel, scales its model to the configured size and clones it into a group node
 * laid out as a grid centred on the origin, then stores that group as Cursor3D. Draw3D runs every
 * frame: it orients the cursor's visual object by the panel's normal angles, moves it to the
 * cursor point and sinks it along the normal. It adds nothing to the view unless the view is 3D
 * and the tool has a roof crease to insert into.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConstruction.RoofPanels
{
    public class PanelMatrixCursor : CursorStandard
    {
        public PanelMatrixCursor(Tool tool) : base(tool, CursorType.Shown)
        {
        }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            if (visuObject == null)
                return;

            RoofElementTool roofTool = tool as RoofElementTool;
            ViewMap3D viewMap3D = viewMap as ViewMap3D;

            BaseSolarPanel panel = null;

            if (roofTool != null && roofTool.CursoringObject != null)
                panel = roofTool.CursoringObject as BaseSolarPanel;

            if (viewMap3D != null && roofTool != null && roofTool.InsertionRoofCrease != null)
            {
                // The transform is reset every frame so that the rotations and moves below replace
                // the previous frame's placement instead of adding to it.
                visuObject.TransformControl.Reset();

                if (panel != null)
                {
                    visuObject.TransformControl.RotateX(panel.RefNormalRotationXY);
                    visuObject.TransformControl.RotateZ(panel.RefNormalRotationZ);
                }

                visuObject.TransformControl.MoveTo(point + tool.ToggleOffset);

                var sp = panel != null ? panel.SolarPanelProps : null;
                if (sp != null)
                {
                    // Pushes the model back along the panel's reference normal: half its depth,
                    // plus the parent's depth offset for on-roof mounting, plus the configured
                    // offset. For example, depth 0.04 and offset 0.01 for a panel that is not
                    // on-roof gives a move of 0.03 along -RefNormal.
                    double depthOffset = 0.5 * sp.Depth;

                    if (sp.PositionType == BaseRoofPanelProperties.RoofPanelPositionType.OnRoof)
                        depthOffset += panel.ParentDepthOffset;

                    depthOffset += sp.DepthOffset;

                    Vector3 offset = panel.RefNormal * -depthOffset;
                    visuObject.TransformControl.MoveBy(offset);
                }

                viewMap3D.AddVisuObject(visuObject);
            }
        }

        public void RebuildCursor3D()
        {
            PanelMatrixTool tool = this.tool as PanelMatrixTool;

            BaseSolarPanel funcPanel = null;

            if (tool != null && tool.CursoringObject != null)
                funcPanel = tool.CursoringObject as BaseSolarPanel;

            if (funcPanel == null)
                return;

            ISceneNode snFunc = funcPanel.GetVisualizationObject();
            if (snFunc == null)
                return;

            snFunc.TransformControl.Reset();

            var sp = funcPanel.SolarPanelProps;
            if (sp != null && funcPanel.ObjectSize != null)
                snFunc.TransformControl.ScaleBy(sp.Width / funcPanel.ObjectSize.x, sp.Height / funcPanel.ObjectSize.y, sp.Depth / funcPanel.ObjectSize.z);

            // The grid extent is the cells plus one gap fewer than there are cells. With 5 cells
            // of width 1 and a gap of 0.2 this is 5 + 0.8 = 5.8.
            double matrixWidth = snFunc.WorldBounds.BoxWidth * tool.CountX + tool.DistanceX * (tool.CountX - 1);
            double matrixHeight = snFunc.WorldBounds.BoxDepth * tool.CountY + tool.DistanceY * (tool.CountY - 1);

            ISceneNode node = SceneManager.CreateGroupNode();
            for (int x = 0; x < tool.CountX; x++)
            {
                for (int y = 0; y < tool.CountY; y++)
                {
                    // Taking the cell centre and subtracting half the extent centres the grid on
                    // the origin. With the numbers above, x = 0 gives 0.5 - 2.9 = -2.4 and x = 4
                    // gives 4.5 + 0.8 - 2.9 = 2.4.
                    double offsetX = snFunc.WorldBounds.BoxWidth * (x + 0.5);
                    if (x >= 1)
                        offsetX += tool.DistanceX * x;
                    offsetX -= 0.5 * matrixWidth;

                    double offsetY = snFunc.WorldBounds.BoxDepth * (y + 0.5);
                    if (y >= 1)
                        offsetY += tool.DistanceY * y;
                    offsetY -= 0.5 * matrixHeight;

                    // Each cell gets its own clone of the scaled model, placed in the flat grid
                    // plane at z = 0.
                    ISceneNode clone = snFunc.Clone(false, false);
                    clone.TransformControl.MoveTo(offsetX, offsetY, 0);

                    node.AddChild(clone);
                }
            }

            Cursor3D = node;
        }
    }
}
