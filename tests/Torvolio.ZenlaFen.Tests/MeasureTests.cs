using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Measuring;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class MeasureTests
    {
        /// <summary>A cumulative measure along a line: its two points, the line's position (the mouse moved there and
        /// clicked) and the point its chain is measured from. It used to stop at the position with an index out of
        /// range: the tool read the position from the measure points that nothing filled.</summary>
        [Fact]
        public void ACumulativeMeasureAlongALineIsPlaced()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewPlan(window);
                window.InvokeToolClickEvent("CumulativeMeasurementHow1");
                foreach (Vector3 point in new[] { new Vector3(0, 0, 0), new Vector3(4, 0, 0), new Vector3(2, 1, 0), new Vector3(3, 1, 0) })
                {
                    Point pixel = ((ViewMap2D)view.ViewMap).WCtoDC(point);
                    ProgramWindow.Mouse(view, "MouseMove", pixel.X, pixel.Y, MouseButtons.None);
                    ProgramWindow.Point(point.x, point.y);
                }
                BMeasureCumulative measure = Assert.Single(view.ActiveFoil.BaseObjectList.Cast<object>().OfType<BMeasureCumulative>());
                Assert.Equal(1.0, measure.Distance, 1);
            });
        }

        /// <summary>A multi measure through picked points: three points (the middle one clicked twice, the second click is
        /// dropped), Enter, then the mouse moved one metre above them and clicked to place the measure line. The measure
        /// has the three points and its line lies where it was placed; it used to lie on the points, as nothing moved the
        /// chain to the mouse while its line was placed.</summary>
        [Fact]
        public void AMultiMeasureOfPickedPointsLiesWhereItsLineIsPlaced()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewPlan(window);
                window.InvokeToolClickEvent("MultiMeasurementHow2");
                foreach (Vector3 point in new[] { new Vector3(0, 0, 0), new Vector3(1, 0, 0), new Vector3(1, 0, 0), new Vector3(3, 0, 0) })
                    ProgramWindow.Point(point.x, point.y);
                ProgramWindow.Key(view, Keys.Enter);
                Point position = ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(1, 1, 0));
                ProgramWindow.Mouse(view, "MouseMove", position.X, position.Y, MouseButtons.None);
                ProgramWindow.Point(1, 1);

                BMeasure measure = Assert.Single(view.ActiveFoil.BaseObjectList.Cast<object>().OfType<BMeasure>());
                Assert.Equal(new[] { 0.0, 1.0, 3.0 }, measure.Points.Cast<Vector3>().Select(p => p.x).ToArray());
                Assert.Equal(1.0, measure.Distance, 1);
                Assert.True(measure.OnLeftSide);
            });
        }

        /// <summary>Measure angle: the status bar asks for each point; with the vertex at the origin and the reference
        /// line along x, the mouse moved to (0, 2), a quarter turn counter-clockwise, and to (0, -2), a quarter turn
        /// clockwise, draws the legs and, between their ends, 90 degrees, the angle the measure places (the cursor was made
        /// with no tool, and with one it drew its arrowheads while its XOR drawing held the device context, so the text
        /// was never drawn; then it read the counter-clockwise turn as 270 degrees, turning the legs' angles on the screen,
        /// whose y runs down).</summary>
        [Fact]
        public void MeasureAngleShowsTheAngleAtTheCursor()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewPlan(window);
                window.InvokeToolClickEvent("AngleMeasurementHow1");
                Assert.Equal("Measure angle: Pick a point.", CyApp.StatusbarText);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(2, 0);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                Point reference = map.WCtoDC(new Vector3(2, 0, 0));
                foreach (double y in new[] { 2.0, -2.0 })
                {
                    Point cursor = map.WCtoDC(new Vector3(0, y, 0));
                    ProgramWindow.Mouse(view, "MouseMove", cursor.X, cursor.Y, MouseButtons.None);
                    ProgramWindow.Wait(200);
                    Assert.Equal("Measure angle: Pick a point on the line whose angle is measured.", CyApp.StatusbarText);
                    // the text starts midway between the legs' ends (to a pixel): the angle drawn there
                    Rectangle text = view.RectangleToScreen(new Rectangle((cursor.X + reference.X) / 2 - 1, (cursor.Y + reference.Y) / 2 - 1, 62, 22));
                    using (Bitmap shot = new Bitmap(text.Width, text.Height))
                    {
                        using (Graphics screen = Graphics.FromImage(shot))
                            screen.CopyFromScreen(text.Location, Point.Empty, text.Size);
                        int unlike = new[] { 0, 1, 2 }.SelectMany(x => new[] { 0, 1, 2 }.Select(dy => Unlike(shot, "90.0 \u00B0", x, dy))).Min();
                        Assert.True(unlike < 30, unlike + " pixels unlike 90.0 degrees where the angle's text is drawn");
                    }
                }
            });
        }

        /// <summary>Measure distance and Measure angle in a plan (Window > New 2D view): the plan draws each measure
        /// with its value, 5.000 m between (0, 0) and (3, 4), its text some pixels high on the screen, and 60 degrees at
        /// the origin between (2, 0) and (1, 1.732). It drew neither: the measures belong to the view they were made in,
        /// and were drawn only in views whose new objects are view specific, which the plan's are not; and the length's
        /// text took its size on paper for its size in the model, a fraction of a pixel in the plan.</summary>
        [Fact]
        public void AMeasureMadeInThePlanIsDrawnThere()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewPlan(window);
                ViewMan2D plan = (ViewMan2D)view.ViewMap.ViewMan;
                System.Func<V2DText[]> texts = () => view.ViewMap.ViewFoil.BaseObjectList.Cast<object>().OfType<BMeasuring>()
                    .SelectMany(measure => plan.ObjectV2DDictionary[measure]?.Cast<object>().OfType<V2DText>() ?? new V2DText[0]).ToArray();
                window.InvokeToolClickEvent("SingleMeasurementHow4");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(3, 4);
                V2DText length = Assert.Single(texts(), text => text.Text == "5.000 m");
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                Assert.InRange(map.WCtoDC(new Vector3()).Y - map.WCtoDC(new Vector3(0, length.WorldHeight, 0)).Y, 5, 50);
                ProgramWindow.Key(view, Keys.Escape);
                window.InvokeToolClickEvent("AngleMeasurementHow1");
                foreach (Vector3 point in new[] { new Vector3(0, 0, 0), new Vector3(2, 0, 0), new Vector3(1, 1.732, 0) })
                    ProgramWindow.Point(point.x, point.y);
                Assert.Equal(new[] { "60.0\u00B0" }, texts().Select(text => text.Text));
            });
        }

        /// <summary>The pixels dark in the shot or in the text drawn at (x, y) in the angle cursor's font, not in both.</summary>
        static int Unlike(Bitmap shot, string text, int x, int y)
        {
            using (Bitmap drawn = new Bitmap(shot.Width, shot.Height))
            using (Graphics graphics = Graphics.FromImage(drawn))
            using (Font font = new Font("Arial", 12))
            {
                graphics.Clear(Color.White);
                graphics.DrawString(text, font, Brushes.Black, x, y, StringFormat.GenericTypographic);
                int unlike = 0;
                for (int i = 0; i < shot.Width; i++)
                    for (int j = 0; j < shot.Height; j++)
                        unlike += (shot.GetPixel(i, j).GetBrightness() < 0.3f) != (drawn.GetPixel(i, j).GetBrightness() < 0.3f) ? 1 : 0;
                return unlike;
            }
        }

        /// <summary>File/New with a plan view of its own.</summary>
        static View2D NewPlan(MDIParent window)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            System.Windows.Forms.Application.DoEvents();
            return (View2D)window.ActiveMdiChild;
        }

        /// <summary>A single measure from its button: the first point clicked twice (the second is dropped), the second
        /// point, then the mouse moved to the line's position and clicked there. The measure measures the two points
        /// and its line lies where it was placed (one metre above them), where a click selects it; Undo takes it
        /// back.</summary>
        [Fact]
        public void AMeasureLineLiesWhereItsPositionIsClicked()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewPlan(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;

                window.InvokeToolClickEvent("SingleMeasurementHow1");
                Assert.IsType<MeasureTool>(CyApp.ActiveDocument.ToolStack.Peek());
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                Point position = map.WCtoDC(new Vector3(2, 1, 0));
                ProgramWindow.Mouse(view, "MouseMove", position.X, position.Y, MouseButtons.None);
                ProgramWindow.Point(2, 1);
                ProgramWindow.Key(view, Keys.Escape);

                BMeasure measure = Assert.Single(view.ActiveFoil.BaseObjectList.Cast<object>().OfType<BMeasure>());
                Assert.True(measure.P1.GetDistanceTo(new Vector3(0, 0, 0)) < 1e-6 && measure.P2.GetDistanceTo(new Vector3(4, 0, 0)) < 1e-6);
                // (the cursor's point is the mouse's, on the view's pixels)
                Assert.Equal(1.0, measure.Distance, 1);
                Assert.True(measure.OnLeftSide);
                ProgramWindow.Click(view, position.X, position.Y);
                ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                Assert.Contains(measure, CyApp.ActiveDocument.SelectedObjects.Cast<IBaseObject>());

                window.InvokeToolClickEvent("Undo");
                Assert.Empty(view.ActiveFoil.BaseObjectList.Cast<object>().OfType<BMeasure>());
            });
        }
    }
}
