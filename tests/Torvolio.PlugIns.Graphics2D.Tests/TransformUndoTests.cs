using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyMath;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Graphics2D.Tests
{
    /// <summary>2D lines and polygons turned, mirrored and copied by the window's commands, with Undo and Redo.</summary>
    public partial class Graphics2DTests
    {
        /// <summary>A line (0,0)-(1,0) and a polygon (2,0),(3,0),(3,1) drawn in a new document's plan view, both
        /// selected.</summary>
        static View2D LineAndPolygon(MDIParent window, out BaseLine line, out BasePoly poly)
        {
            View2D view = NewDocumentWithTool(window, "Line");
            ProgramWindow.Point(0, 0);
            ProgramWindow.Point(1, 0);
            ProgramWindow.Key(view, Keys.Escape);
            StartTool(window, "Polygon");
            window.InvokeToolClickEvent(ResourceHelper.GetGuid("PolygonHow1").ToString());
            ProgramWindow.Point(2, 0);
            ProgramWindow.Point(3, 0);
            ProgramWindow.Point(3, 1);
            ProgramWindow.Point(2, 0);
            ProgramWindow.Key(view, Keys.Enter);
            line = Assert.Single(Drawn<BaseLine>(view));
            poly = Assert.Single(Drawn<BasePoly>(view));
            CyApp.ActiveDocument.SelectObjects(new SelectionList { new Selection(line, 0.0), new Selection(poly, 0.0) }, true);
            return view;
        }

        /// <summary>Nothing selected at the end: the selection's commands in the window's bars would give the next
        /// test's new view another size.</summary>
        static void Deselect()
        {
            CyApp.ActiveDocument.SelectObjects(new SelectionList(), true);
        }

        static void AssertAt(BaseLine line, BasePoly poly, params double[] xy)
        {
            AssertNear(new Vector3(xy[0], xy[1], 0), line.StartPoint);
            AssertNear(new Vector3(xy[2], xy[3], 0), line.EndPoint);
            for (int i = 0; i < 3; i++)
                AssertNear(new Vector3(xy[4 + 2 * i], xy[5 + 2 * i], 0), poly.Polygon.Points[i]);
        }

        /// <summary>Rotate in the view plane about (0,0), the angle given by a point straight above the centre: the
        /// line and the polygon turn a quarter; Undo turns them back, Redo turns them again.</summary>
        [Fact]
        public void ALineAndAPolygonTurnInTheViewPlaneWithUndoAndRedo()
        {
            ProgramWindow.Run(window =>
            {
                LineAndPolygon(window, out BaseLine line, out BasePoly poly);
                window.InvokeToolClickEvent("RotateSelectionViewPlane");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0, 1);
                AssertAt(line, poly, 0, 0, 0, 1, 0, 2, 0, 3, -1, 3);
                window.InvokeToolClickEvent("Undo");
                AssertAt(line, poly, 0, 0, 1, 0, 2, 0, 3, 0, 3, 1);
                window.InvokeToolClickEvent("Redo");
                AssertAt(line, poly, 0, 0, 0, 1, 0, 2, 0, 3, -1, 3);
                Deselect();
            });
        }

        /// <summary>Mirror at the axis through (5,0) and (5,1): the line and the polygon land on the other side;
        /// Undo puts them back, Redo mirrors them again.</summary>
        [Fact]
        public void ALineAndAPolygonMirroredAtAnAxisWithUndoAndRedo()
        {
            ProgramWindow.Run(window =>
            {
                LineAndPolygon(window, out BaseLine line, out BasePoly poly);
                window.InvokeToolClickEvent("MirrorAxis");
                ProgramWindow.Point(5, 0);
                ProgramWindow.Point(5, 1);
                AssertAt(line, poly, 10, 0, 9, 0, 8, 0, 7, 0, 7, 1);
                window.InvokeToolClickEvent("Undo");
                AssertAt(line, poly, 0, 0, 1, 0, 2, 0, 3, 0, 3, 1);
                window.InvokeToolClickEvent("Redo");
                AssertAt(line, poly, 10, 0, 9, 0, 8, 0, 7, 0, 7, 1);
                Deselect();
            });
        }

        /// <summary>Copy by two points from (0,0) to (0,2): a copy of the line lies 2 above it; Undo takes the copy
        /// out and leaves the line, Redo puts the copy back where it was placed.</summary>
        [Fact]
        public void UndoOfACopyByTwoPointsTakesTheCopyOut()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = LineAndPolygon(window, out BaseLine line, out BasePoly poly);
                CyApp.ActiveDocument.SelectObjects(new SelectionList { new Selection(line, 0.0) }, true);
                window.InvokeToolClickEvent("CopySelectionPoint");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0, 2);
                BaseLine copy = Drawn<BaseLine>(view).Single(l => l != line);
                AssertNear(new Vector3(1, 2, 0), copy.EndPoint);
                window.InvokeToolClickEvent("Undo");
                Assert.Same(line, Assert.Single(Drawn<BaseLine>(view)));
                AssertNear(new Vector3(1, 0, 0), line.EndPoint);
                window.InvokeToolClickEvent("Redo");
                Assert.Equal(2, Drawn<BaseLine>(view).Count);
                AssertNear(new Vector3(1, 2, 0), Drawn<BaseLine>(view).Single(l => l != line).EndPoint);
                Deselect();
            });
        }
    }
}
