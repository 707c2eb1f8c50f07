/*
 * Tool that flips the direction of a wall the user picks. Clicking a chosen wall mirrors it about
 * its center-line midpoint along its direction, and the cursor draws an arrow along the wall
 * showing the current direction.
 */
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class DirectionWallTool : ChooseWallTool
    {
        public DirectionWallTool(Document doc, BFoil foil, string undoText) :
            base(doc, foil, undoText, ChooseType.WALL)
        {
            exclusivityMode = ExclusiveMode.None;
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            // A click with no wall chosen still reports success. With an undo entry already open,
            // it reports NoAction and changes nothing.
            if (CurrentWall == null)
                return Tool.Result.Success;
            if (document.DocUndoManager.CurrentEntry != null)
                return Tool.Result.NoAction;

            // View managers are switched off for the change and re-enabled in finally only if they
            // were on before. This way an exception cannot leave them disabled, and a caller's
            // disabled state is kept.
            bool viewmansWereEnabled = document.DisableAllViewMans(ViewManEnableToggleFlags.Tools);
            try
            {
                CurrentWall.TransparentVisualization = false;
                document.MirrorObject(CurrentWall, CurrentWall.CenterLine.p1.MidPoint(CurrentWall.CenterLine.p2),
                    CurrentWall.Direction, true);
            }
            finally
            {
                if (viewmansWereEnabled)
                    document.EnableAllViewMans(true);
                UpdateAllViews(ViewUpdateReason.NewCursorPosition);
            }

            return Tool.Result.Success;
        }

        protected override void CreateCursorLines3D(IViewMapGeo viewMap)
        {
            base.CreateCursorLines3D(viewMap);

            if (CurrentWall == null)
            {
                Cursor.Lines3DClear();
                return;
            }

            // The shaft ends start at the center-line ends, swapped so that point1 is p2. Walls
            // shorter than 1 get both ends pushed 0.5 outward, and longer ones get them pulled 0.5
            // inward. With Direction pointing from p1 to p2, a 4-long wall gives a 3-long shaft
            // and a 0.6-long wall a 1.6-long one.
            Vector3 point2 = new Vector3(CurrentWall.CenterLine.p1);
            Vector3 point1 = new Vector3(CurrentWall.CenterLine.p2);
            if (point2.GetDistanceTo(point1) < 1)
            {
                point2 += 0.5 * CurrentWall.Direction.Inverted();
                point1 += 0.5 * CurrentWall.Direction;
            }
            else
            {
                point2 += 0.5 * CurrentWall.Direction;
                point1 += 0.5 * CurrentWall.Direction.Inverted();
            }

            Line3 cl3 = new Line3(point2, point1);
            Cursor.Lines3DAddLine(cl3);

            // The arrowhead base sits 0.2 back from point1. Its corners are the perpendicular feet
            // on the two long top-view edges (at z 0), and the three lines close a triangle.
            Vector3 topPoint = new Vector3(point1);
            topPoint += 0.2 * (CurrentWall.Direction.Inverted());
            Line3 topLeft = new Line3(CurrentWall.TopViewEdges[0].x, CurrentWall.TopViewEdges[0].y, 0,
                CurrentWall.TopViewEdges[1].x, CurrentWall.TopViewEdges[1].y, 0);
            Line3 topRight = new Line3(CurrentWall.TopViewEdges[3].x, CurrentWall.TopViewEdges[3].y, 0,
                CurrentWall.TopViewEdges[2].x, CurrentWall.TopViewEdges[2].y, 0);

            Vector3 topLeftPoint = topLeft.PerpendicularPoint(topPoint);
            Vector3 topRightPoint = topRight.PerpendicularPoint(topPoint);

            Cursor.Lines3DAddLine(new Line3(point1, topLeftPoint));
            Cursor.Lines3DAddLine(new Line3(point1, topRightPoint));
            Cursor.Lines3DAddLine(new Line3(topLeftPoint, topRightPoint));
        }
    }
}
