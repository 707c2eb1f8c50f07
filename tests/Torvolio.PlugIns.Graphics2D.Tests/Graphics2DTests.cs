using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Graphics2D.Tests
{
    /// <summary>Drawing and editing in the 2D view of a new document, in the program's window.</summary>
    public partial class Graphics2DTests
    {
        /// <summary>File/New, then the tool of the 2D graphics category with the given caption.</summary>
        static View2D NewDocumentWithTool(MDIParent window, string caption)
        {
            List<View2D> before = window.MdiChildren.OfType<View2D>().ToList();
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            System.Windows.Forms.Application.DoEvents();
            // The user works in the new document's view.
            View2D view = window.MdiChildren.OfType<View2D>().Single(v => !before.Contains(v));
            if (window.ActiveMdiChild != view)
                view.Activate();
            System.Windows.Forms.Application.DoEvents();
            Assert.Same(view.Document, CyApp.ActiveDocument);
            if (caption != null)
                StartTool(window, caption);
            return view;
        }

        static void StartTool(MDIParent window, string caption)
        {
            UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
            window.InvokeToolClickEvent(toolbars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "2D Graphics").Key);
            window.InvokeToolClickEvent(toolbars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == caption || t.Key == caption).Key);
        }

        /// <summary>The objects of a type in the view's foils (the drawing foil and the view's own).</summary>
        static List<T> Drawn<T>(View2D view)
        {
            return view.ActiveFoil.BaseObjectList.Cast<object>().Concat(view.ViewMap.ViewFoil.BaseObjectList.Cast<object>())
                .OfType<T>().Distinct().ToList();
        }

        /// <summary>The mouse moved to a pixel and clicked there, as a user draws.</summary>
        static void ClickAt(View2D view, Point p)
        {
            ProgramWindow.Mouse(view, "MouseMove", p.X, p.Y, MouseButtons.None);
            ProgramWindow.Click(view, p.X, p.Y);
        }

        static void AssertNear(Vector3 expected, Vector3 actual)
        {
            Assert.True(expected.GetDistanceTo(actual) < 1e-6, "expected " + expected + ", got " + actual);
        }

        /// <summary>Two lines drawn by clicks in the view; a click on one selects it (after the double-click
        /// time), and dragging it with the mouse moves that line only.</summary>
        [Fact]
        public void LinesDrawnByClicksAreSelectedByAClickAndDragged()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Line");
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickAt(view, new Point(100, 100));
                ClickAt(view, new Point(300, 100));
                ClickAt(view, new Point(100, 300));
                ClickAt(view, new Point(300, 300));
                List<BaseLine> lines = Drawn<BaseLine>(view);
                Assert.Equal(2, lines.Count);
                BaseLine upper = lines.Single(l => map.WCtoDC(l.StartPoint).Y == 100);
                BaseLine lower = lines.Single(l => l != upper);
                AssertNear(map.DCtoWC(new Point(300, 100)), upper.EndPoint);
                Assert.IsType<LineTool>(CyApp.ActiveDocument.ToolStack.Peek());

                // Escape ends the line tool. A click on the upper line selects an object under the cursor once
                // the click is known to be no double click; the detail's area lies there too, and a second
                // click on the same spot steps on to the next object there.
                ProgramWindow.Key(view, Keys.Escape);
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
                for (int click = 0; click < 2 && !CyApp.ActiveDocument.SelectedObjects.Contains(upper); click++)
                {
                    ClickAt(view, new Point(150, 100));
                    ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                    Assert.Equal(1, CyApp.ActiveDocument.SelectedObjects.Count);
                }
                Assert.Equal(new IBaseObject[] { upper }, CyApp.ActiveDocument.SelectedObjects.Cast<IBaseObject>().ToArray());

                // Pressed on the selected line, moved (a drag starts while the mouse is still on it) 40 pixels
                // down and released: the line moves along.
                Vector3 start = new Vector3(upper.StartPoint), lowerStart = new Vector3(lower.StartPoint);
                ProgramWindow.Mouse(view, "MouseDown", 150, 100);
                ProgramWindow.Mouse(view, "MouseMove", 150, 103);
                ProgramWindow.Mouse(view, "MouseMove", 150, 140);
                ProgramWindow.Mouse(view, "MouseUp", 150, 140);
                AssertNear(start + (map.DCtoWC(new Point(150, 140)) - map.DCtoWC(new Point(150, 100))), upper.StartPoint);
                AssertNear(lowerStart, lower.StartPoint);
                // The view shows it there: the line is under the mouse at its new place.
                Assert.Contains(upper, map.ObjectsUnderCursor(new Point(150, 140), new ObjectDetectionArgs()).Cast<IBaseObject>());
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
            });
        }

        /// <summary>A line drawn, selected by a click and its properties dialog opened with Edit/Properties: its page
        /// shows the line, and the colour and pen width chosen there reach the line, also in the open plan view (it kept drawing
        /// the line as it was before); Undo takes the change back, the next
        /// Undo the line, and Redo brings the line back.</summary>
        [Fact]
        public void ALinesColourAndWidthAreChangedInItsPropertiesDialog()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Line");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(1, 0.5);
                ProgramWindow.Key(view, Keys.Escape);
                BaseLine line = Assert.Single(Drawn<BaseLine>(view));
                Point onLine = ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(0.5, 0.25, 0));
                for (int click = 0; click < 2 && !CyApp.ActiveDocument.SelectedObjects.Contains(line); click++)
                {
                    ClickAt(view, onLine);
                    ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                }
                Assert.Equal(new IBaseObject[] { line }, CyApp.ActiveDocument.SelectedObjects.Cast<IBaseObject>().ToArray());
                Color before = line.LineProps.LineProps.LineColor;

                ProgramWindow.Answering(form =>
                {
                    List<Control> controls = ProgramWindow.AllControls(form).ToList();
                    Torvolio.CyGUI.Controls.ColorSelection.ColorSelector colour = controls.OfType<Torvolio.CyGUI.Controls.ColorSelection.ColorSelector>().FirstOrDefault();
                    if (colour != null)
                    {
                        colour.Color = Color.Red;
                        controls.OfType<Torvolio.CyGUI.Controls.PenWidthComboBox>().Single().PenWidth = 0.5f;
                    }
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Equal(Color.Red.ToArgb(), line.LineProps.LineProps.LineColor.ToArgb());
                Assert.Equal(0.5f, line.LineProps.LineProps.Width);
                // the open plan view draws it so too
                V2DLine drawn = ((ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary[line].OfType<V2DLine>().Single();
                Assert.Equal(Color.Red.ToArgb(), drawn.LineProps.LineColor.ToArgb());
                Assert.Equal(0.5f, drawn.LineProps.Width);

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(before.ToArgb(), Assert.Single(Drawn<BaseLine>(view)).LineProps.LineProps.LineColor.ToArgb());
                // the next Undo takes the line away (the dialog's preview had emptied the window's undo list, and
                // this Undo stopped on it), Redo brings it back
                window.InvokeToolClickEvent("Undo");
                Assert.Empty(Drawn<BaseLine>(view));
                window.InvokeToolClickEvent("Redo");
                Assert.Single(Drawn<BaseLine>(view));
            });
        }

        /// <summary>A polygon closed by a click on its first point, and Enter pressed after it (no new polygon begun):
        /// one closed polygon, no empty one. Its properties dialog comes up without an error (the fill page's size was
        /// missing, and the dialog's layout threw), shows its fill page laid out within it, gets a hatch chosen in the
        /// fill dialog of its filling preview, and the polygon is filled with it, also in the open plan view (it kept drawing the
        /// fill the polygon had before); Undo gives back the polygon without its fill.</summary>
        [Fact]
        public void AClosedPolygonGetsAHatchInItsPropertiesDialog()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Polygon");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("PolygonHow1").ToString());
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(1, 0);
                ProgramWindow.Point(1, 1);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Key(view, Keys.Enter);
                BasePoly poly = Assert.Single(Drawn<BasePoly>(view));
                Assert.True(poly.Polygon.Closed);
                Assert.Equal(3, poly.Polygon.PointCount);

                CyApp.ActiveDocument.SelectObjects(new SelectionList { new Selection(poly, 0.0) }, true);
                // (the window's error handler writes what the window throws to the program's log)
                string log = Torvolio.PrilaZo.LogFileWriter.GetLogFileName();
                int logged = System.IO.File.Exists(log) ? System.IO.File.ReadAllText(log).Length : 0;
                List<Control> overlapping = null;
                ProgramWindow.Answering(form =>
                {
                    List<Control> controls = ProgramWindow.AllControls(form).ToList();
                    // the fill page lies within the dialog, its controls side by side within their groups
                    Control page = controls.FirstOrDefault(c => c is Torvolio.PlugIns.Graphics2D.Filled2DPropertyPage);
                    if (page != null && overlapping == null)
                        overlapping = ProgramWindow.AllControls(page).Where(c => c.Parent is GroupBox).Prepend(page).Where(c => !c.Parent.ClientRectangle.Contains(c.Bounds)
                            || (c != page && c.Parent.Controls.Cast<Control>().Any(o => o != c && o.Bounds.IntersectsWith(c.Bounds)))).ToList();
                    Infragistics.Win.UltraWinEditors.UltraOptionSet style = controls.OfType<Infragistics.Win.UltraWinEditors.UltraOptionSet>().FirstOrDefault();
                    if (style != null)
                    {
                        style.Value = (int)Torvolio.CyGUI.Drawing.FillStyle.Hatch;
                        return ProgramWindow.Confirm(form);
                    }
                    // the filling preview is clicked once; its fill dialog comes up over the properties dialog
                    FillPropertiesPreview filling = controls.OfType<FillPropertiesPreview>().FirstOrDefault();
                    if (filling != null && filling.Tag == null)
                    {
                        filling.Tag = filling;
                        form.BeginInvoke((MethodInvoker)(() => typeof(Control).GetMethod("OnClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                            .Invoke(filling, new object[] { EventArgs.Empty })));
                        return null;
                    }
                    return System.Windows.Forms.Application.OpenForms.Cast<Form>().Count(f => f.Modal && f.Visible) == 1 ? ProgramWindow.Confirm(form) : null;
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Empty(overlapping);
                Assert.DoesNotContain("OnThreadException", System.IO.File.Exists(log) ? System.IO.File.ReadAllText(log).Substring(logged) : "");
                Assert.Equal(Torvolio.CyGUI.Drawing.FillStyle.Hatch, poly.Props2D.FillProps.FillStyle);
                // the open plan view draws it hatched too
                V2DPolygon drawn = ((ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary[poly].OfType<V2DPolygon>().Single();
                Assert.Equal(Torvolio.CyGUI.Drawing.FillStyle.Hatch, drawn.FillProps.FillStyle);
                // (Undo puts back a copy of the polygon as it was)
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(Torvolio.CyGUI.Drawing.FillStyle.Empty, Assert.Single(Drawn<BasePoly>(view)).Props2D.FillProps.FillStyle);
            });
        }

        /// <summary>A closed polygon's properties dialog; its border line preview clicked opens the line properties dialog,
        /// whose New line type makes a line "Dashes" of one segment (length 4, distance 2): the segment's dialog has its title
        /// (it had none), its row reads "Segment 1" and fits its column (it read "Use Segments1", cut), the line is chosen,
        /// and the edit button's text fits the button (it showed a whole sentence, cut to "Edit the chosen"). The line is
        /// kept in the user's line type file, which the next start reads back (it was written to a file named by the
        /// filter text "File in Program directory (*.tll)|*.tll").</summary>
        [Fact]
        public void TheEditButtonOfANewLineTypeShowsATextThatFits()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Polygon");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("PolygonHow1").ToString());
                foreach (Vector3 p in new[] { new Vector3(0, 0, 0), new Vector3(1, 0, 0), new Vector3(1, 1, 0), new Vector3(0, 0, 0) })
                    ProgramWindow.Point(p.x, p.y);
                ProgramWindow.Key(view, Keys.Enter);
                CyApp.ActiveDocument.SelectObjects(new SelectionList { new Selection(Assert.Single(Drawn<BasePoly>(view)), 0.0) }, true);
                int step = 0;
                string chosen = null, row = null, title = null;
                List<string> cut = new List<string>();
                Action<string, Font, int> fits = (text, font, width) =>
                {
                    int needed = TextRenderer.MeasureText(text, font).Width;
                    if (needed >= width)
                        cut.Add("'" + text + "' needs " + needed + " px in " + width + " px");
                };
                // each step answers its own dialog: a click that opens the next dialog is posted, a button returned confirms
                Action<Form, Control> click = (form, control) => form.BeginInvoke((MethodInvoker)(() => typeof(Control).GetMethod("OnClick",
                    System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(control, new object[] { EventArgs.Empty })));
                ProgramWindow.Answering(form =>
                {
                    List<Control> controls = ProgramWindow.AllControls(form).ToList();
                    Func<string, Control> named = name => controls.Single(c => c.Name == name);
                    Type line = typeof(Torvolio.CyGUI.Drawing.LinePropertiesDialog), type = typeof(Torvolio.CyGUI.Drawing.UserPenTypeDialog);
                    Type[] dialogs = { typeof(Form), line, type, typeof(Torvolio.CyGUI.Drawing.SegmentDialog), type, line, typeof(Form) };
                    bool properties = controls.OfType<Torvolio.CyGUI.Drawing.LinePropertiesPreview>().Any();
                    // (and only once the dialog of the step before is closed: so many dialogs are open)
                    int open = System.Windows.Forms.Application.OpenForms.Cast<Form>().Count(f => f.Modal && f.Visible);
                    if (step >= dialogs.Length || !dialogs[step].IsInstanceOfType(form) || (dialogs[step] == typeof(Form)) != properties
                        || open != new[] { 1, 2, 3, 4, 3, 2, 1 }[step])
                        return null;
                    if (step == 0)
                        click(form, controls.OfType<Torvolio.CyGUI.Drawing.LinePropertiesPreview>().First(p => p.Visible));
                    else if (step == 1)
                        click(form, named("btnNewLineType"));
                    else if (step == 2)
                    {
                        named("txtName").Text = "Dashes";
                        click(form, named("btnNewSegment"));
                    }
                    else if (step == 3)
                    {
                        title = form.Text;
                        ((NumericUpDown)named("numLength")).Value = 4;
                        ((NumericUpDown)named("numDistance")).Value = 2;
                    }
                    else if (step == 4)
                    {
                        ListView segments = (ListView)named("listViewSegments");
                        row = segments.Items[0].Text;
                        fits(row, segments.Font, segments.Columns[0].Width);
                    }
                    else if (step == 5)
                    {
                        Button edit = (Button)named("btnEditLine");
                        chosen = named("lblLineNameValue").Text;
                        fits(edit.Text, edit.Font, edit.Width);
                    }
                    return step++ >= 3 ? ProgramWindow.Confirm(form) : null;
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Equal(7, step);
                Assert.Equal("Dashes", chosen);
                Assert.Equal("Segment 1", row);
                Assert.Empty(cut);
                Assert.Equal("Segment", title);
                string kept = System.IO.Path.Combine(Torvolio.PrilaZo.GlobalConfig.GetLocalStoragePath(Torvolio.PrilaZo.Configuration.CyConfigStorageType.LocalUser, true), "UserLineTypes.tll");
                Assert.True(System.IO.File.Exists(kept), kept);
                Torvolio.CyGUI.Drawing.LineProperties.LoadUserTypes();
                Assert.Contains("Dashes", Torvolio.CyGUI.Drawing.LineProperties.UserLines.Select(l => l.Name));
            });
        }

        /// <summary>The Line of the 2D graphics, then a single dimension placed from its button while the line's How tools
        /// are shown, then Line again: the line tool starts (the dimension's button unchecked the line's How tools, and Line
        /// started nothing, also when pressed again).</summary>
        [Fact]
        public void TheLineToolStartsAgainAfterASingleDimension()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Line");
                while (!CyApp.ActiveDocument.ToolStack.IsEmpty)
                    ProgramWindow.Key(view, Keys.Escape);
                window.InvokeToolClickEvent("SingleMeasurementHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(1, 0);
                ProgramWindow.Point(0.5, 0.3);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.Single(view.ActiveFoil.BaseObjectList.Cast<object>().OfType<Torvolio.CyCore.Measurement.BMeasure>());

                StartTool(window, "Line");
                Assert.IsType<LineTool>(CyApp.ActiveDocument.ToolStack.Peek());
            });
        }

        /// <summary>A line drawn and selected, then moved by two points from the button that the selection shows beside the
        /// line's How tools, then Line again: the line tool starts (the move's plain button unchecked the line's How tools).</summary>
        [Fact]
        public void TheLineToolStartsAgainAfterAMoveByTwoPoints()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Line");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(1, 0);
                while (!CyApp.ActiveDocument.ToolStack.IsEmpty)
                    ProgramWindow.Key(view, Keys.Escape);
                BaseLine line = Assert.Single(Drawn<BaseLine>(view));
                CyApp.ActiveDocument.SelectObjects(new SelectionList { new Selection(line, 0.0) }, true);
                window.InvokeToolClickEvent("MoveSelectionPoint");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0, 1);
                AssertNear(new Vector3(0, 1, 0), line.StartPoint);

                StartTool(window, "Line");
                Assert.IsType<LineTool>(CyApp.ActiveDocument.ToolStack.Peek());
            });
        }

        /// <summary>A circle by its centre and a point on it; with the three-point kind three points on one line give
        /// no circle (the tool takes the next three), three others the circle through them. The tool goes on after
        /// each circle.</summary>
        [Fact]
        public void CirclesByCentreAndRadiusAndByThreePoints()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Circle");
                Assert.IsType<CircleTool>(CyApp.ActiveDocument.ToolStack.Peek());
                ProgramWindow.Point(0.1, 0.1);
                Assert.IsType<CircleTool>(CyApp.ActiveDocument.ToolStack.Peek());
                ProgramWindow.Point(0.4, 0.5);
                BaseCircle byCentre = Assert.Single(Drawn<BaseCircle>(view));
                AssertNear(new Vector3(0.1, 0.1, 0), byCentre.Circle.Center);
                Assert.Equal(0.5, byCentre.Circle.Radius, 9);
                Assert.Equal(0, ((CircleTool)CyApp.ActiveDocument.ToolStack.Peek()).Count);

                window.InvokeToolClickEvent(ResourceHelper.GetGuid("CircleHow3").ToString());
                CircleTool threePoints = Assert.IsType<CircleTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Assert.Equal(ToolCircle.CircleType.THREEPNT, threePoints.Type);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0.2, 0.2);
                ProgramWindow.Point(0.5, 0.5);
                Assert.Single(Drawn<BaseCircle>(view));
                Assert.Same(threePoints, CyApp.ActiveDocument.ToolStack.Peek());
                Assert.Equal(0, threePoints.Count);

                ProgramWindow.Point(0.3, 0);
                ProgramWindow.Point(0, 0.3);
                ProgramWindow.Point(-0.3, 0);
                BaseCircle byThree = Drawn<BaseCircle>(view).Single(c => c != byCentre);
                AssertNear(new Vector3(0, 0, 0), byThree.Circle.Center);
                Assert.Equal(0.3, byThree.Circle.Radius, 9);
            });
        }

        /// <summary>The rectangle, ellipse and arc tools draw from the points of the how tool chosen: two corners
        /// give a rectangle (the same corner twice gives the box that it has no area, and no rectangle), three points a
        /// rotated one, centre and corner an ellipse of those radii, centre, start and end an arc.</summary>
        [Fact]
        public void RectanglesEllipseAndArcByTheirHowTools()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Rectangle");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("RectHow1").ToString());
                ProgramWindow.Point(0, 0);
                List<string> boxes = ProgramWindow.Answering("OK", () => ProgramWindow.Point(0, 0));
                Assert.Contains("no area", Assert.Single(boxes));
                Assert.Empty(Drawn<BaseRect>(view));
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0.4, 0.2);
                Assert.Single(Drawn<BaseRect>(view));
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("RectHow2").ToString());
                ProgramWindow.Point(1, 0);
                ProgramWindow.Point(1.4, 0);
                ProgramWindow.Point(1.2, 0.3);
                Assert.Equal(2, Drawn<BaseRect>(view).Count);

                StartTool(window, "Ellipse");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("EllipseHow1").ToString());
                // the ellipse and arc tools read where the mouse snapped: it is over the view, off the shapes
                Point free = ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(0.2, 1.8, 0));
                ProgramWindow.Mouse(view, "MouseMove", free.X, free.Y, MouseButtons.None);
                ProgramWindow.Point(0, 1);
                ProgramWindow.Point(0.3, 1.2);
                BaseEllipse ellipse = Assert.Single(Drawn<BaseEllipse>(view));
                Assert.Equal(0.3, ellipse.RadiusX, 9);
                Assert.Equal(0.2, ellipse.RadiusY, 9);
                // by three points: a diameter, then a point beside its middle; the ellipse lies along the diameter
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("EllipseHow3").ToString());
                ProgramWindow.Mouse(view, "MouseMove", free.X, free.Y, MouseButtons.None);
                ProgramWindow.Point(1, 1);
                ProgramWindow.Point(1, 2);
                ProgramWindow.Point(1.2, 1.5);
                BaseEllipse byDiameter = Drawn<BaseEllipse>(view).Single(e => e != ellipse);
                Assert.Equal(0.5, byDiameter.RadiusX, 9);
                Assert.Equal(1.0, byDiameter.Polygon.Points[0].x, 9);

                StartTool(window, "Arc");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("ArcHow2").ToString());
                ProgramWindow.Mouse(view, "MouseMove", free.X, free.Y, MouseButtons.None);
                ProgramWindow.Point(2, 0);
                ProgramWindow.Point(2.5, 0);
                ProgramWindow.Point(2, 0.5);
                Assert.Single(Drawn<BaseArc>(view));
            });
        }

        /// <summary>The parallel line and parallel polyline how tools draw beside the points clicked, at the tool's distance
        /// (0.25): two points give a line, the points of a polyline and Enter a polyline whose ends stand square off its end
        /// edges, and the tools go on. Nothing was drawn: they waited for their base tools to answer with a name those
        /// never send when the input is done; the polyline was offset as closed, its ends cut by the closing edge.</summary>
        [Fact]
        public void ParallelLineAndPolylineAreDrawnBesideTheirPoints()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Line");
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("LineHow2").ToString());
                foreach (Vector3 point in new[] { new Vector3(0, 0, 0), new Vector3(1, 0, 0) })
                {
                    // (the tool draws its parallel where the mouse is)
                    Point pixel = map.WCtoDC(point);
                    ProgramWindow.Mouse(view, "MouseMove", pixel.X, pixel.Y, MouseButtons.None);
                    ProgramWindow.Point(point.x, point.y);
                }
                BaseLine line = Assert.Single(Drawn<BaseLine>(view));
                Assert.Equal(0.25, Math.Abs(line.StartPoint.y), 2);
                Assert.Equal(line.StartPoint.y, line.EndPoint.y, 2);
                Assert.Equal(1.0, Math.Abs(line.EndPoint.x - line.StartPoint.x), 2);
                Assert.IsType<LineToolParallel>(CyApp.ActiveDocument.ToolStack.Peek());

                StartTool(window, "Polygon");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("PolygonHow3").ToString());
                foreach (Vector3 point in new[] { new Vector3(0, 2, 0), new Vector3(1, 2, 0), new Vector3(1, 3, 0) })
                {
                    Point pixel = map.WCtoDC(point);
                    ProgramWindow.Mouse(view, "MouseMove", pixel.X, pixel.Y, MouseButtons.None);
                    ProgramWindow.Point(point.x, point.y);
                }
                ProgramWindow.Key(view, Keys.Enter);
                BasePoly polyline = Assert.Single(Drawn<BasePoly>(view));
                Assert.Equal(3, polyline.Polygon.PointCount);
                // (its ends stand square off its end edges)
                Assert.Equal(0.0, polyline.Polygon.FirstPoint.x, 2);
                Assert.Equal(3.0, polyline.Polygon.LastPoint.y, 2);
                Assert.IsType<PolyToolParallel>(CyApp.ActiveDocument.ToolStack.Peek());
                // (the window's line and polygon tools start the how tool chosen last: the plain ones are chosen again)
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("PolygonHow1").ToString());
                StartTool(window, "Line");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("LineHow1").ToString());
            });
        }

        /// <summary>The parallel line tool's options window closes with the tool (Escape), and the parallel polygon tool
        /// started next shows its own: 0.5 typed there puts its polyline 0.5 beside its points, and its window closes with
        /// it too. The tools dropped their options after each insert, so the window stayed open with the ended tool's
        /// distance, which took the 0.5, and the polyline came out 0.25 off. Space in the view puts the focus into the
        /// distance field shown for each line and polyline, the next ones too, which take the distance typed there; for those
        /// the tools made new options the window never showed, and Space focused them, so the focus stayed in the view.</summary>
        [Fact]
        public void EachParallelToolsOptionsCloseWithItAndGiveItTheDistanceTyped()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Line");
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                Func<Form> options = () => System.Windows.Forms.Application.OpenForms.Cast<Form>().SingleOrDefault(f => f is ToolOptionsWindow && f.Visible);
                // Space in the view (where a click puts the focus) reaches the field shown, and a distance is typed there.
                Action<string> typed = text =>
                {
                    view.Focus();
                    ProgramWindow.Key(view, Keys.Space);
                    TextBox distance = ProgramWindow.AllControls(options()).OfType<TextBox>().Single();
                    Assert.True(distance.Focused);
                    distance.Text = text;
                };
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("LineHow2").ToString());
                ClickAt(view, map.WCtoDC(new Vector3(0, 0, 0)));
                ClickAt(view, map.WCtoDC(new Vector3(1, 0, 0)));
                Assert.Single(Drawn<BaseLine>(view));
                Assert.NotNull(options());
                ClickAt(view, map.WCtoDC(new Vector3(0, 4, 0)));
                typed("0.5");
                ClickAt(view, map.WCtoDC(new Vector3(1, 4, 0)));
                Assert.Equal(0.5, Math.Abs(Drawn<BaseLine>(view).Max(l => l.StartPoint.y) - 4), 2);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.Null(options());

                StartTool(window, "Polygon");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("PolygonHow3").ToString());
                ClickAt(view, map.WCtoDC(new Vector3(0, 2, 0)));
                typed("0.5");
                ClickAt(view, map.WCtoDC(new Vector3(1, 2, 0)));
                ClickAt(view, map.WCtoDC(new Vector3(1, 3, 0)));
                ProgramWindow.Key(view, Keys.Enter);
                BasePoly polyline = Assert.Single(Drawn<BasePoly>(view));
                Assert.Equal(0.5, Math.Abs(polyline.Polygon.FirstPoint.y - 2), 2);
                ClickAt(view, map.WCtoDC(new Vector3(0, 5, 0)));
                typed("0.75");
                ClickAt(view, map.WCtoDC(new Vector3(1, 5, 0)));
                ProgramWindow.Key(view, Keys.Enter);
                Assert.Equal(0.75, Math.Abs(Drawn<BasePoly>(view).Max(p => p.Polygon.FirstPoint.y) - 5), 2);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.Null(options());
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("PolygonHow1").ToString());
                StartTool(window, "Line");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("LineHow1").ToString());
            });
        }

        /// <summary>Dialogs start in the field they name: the text tool's dialog takes a text typed at once, and K in the
        /// line tool opens the coordinate dialog in X, its value selected: 2 typed at once, Tab, 3 typed, Tab reaches Z,
        /// and OK starts the line at (2, 3). The field a dialog names to start in was never focused, so the text dialog
        /// started on OK and the coordinate dialog in Z, and its fields' tab order ran Z, Y, X.</summary>
        [Fact]
        public void TheTextAndCoordinateDialogsStartInTheirFirstField()
        {
            ProgramWindow.Run(window =>
            {
                Func<Form, TextBox> focused = form => ProgramWindow.AllControls(form).OfType<TextBox>().FirstOrDefault(t => t.Focused);
                View2D view = NewDocumentWithTool(window, null);
                window.InvokeToolClickEvent("TextHow1");
                ProgramWindow.Answering(form =>
                {
                    if (focused(form) != null)
                        focused(form).SelectedText = "Hall";
                    return ProgramWindow.Confirm(form);
                }, () => ProgramWindow.Point(0.1, 0.1));
                ProgramWindow.Key(view, Keys.Escape);
                Assert.Equal(new[] { "Hall" }, Drawn<BText>(view).Select(t => t.TextProps.Text));

                StartTool(window, "Line");
                List<string> fields = new List<string>();
                ProgramWindow.Answering(form =>
                {
                    foreach (string typed in new[] { "2", "3", null })
                    {
                        TextBox field = focused(form);
                        fields.Add(field?.Parent.Name);
                        if (field == null || typed == null)
                            break;
                        field.SelectedText = typed;
                        ProgramWindow.Key(field, Keys.Tab);
                    }
                    return ProgramWindow.Confirm(form);
                }, () => ProgramWindow.Key(view, Keys.K));
                Assert.Equal(new[] { "numX", "numY", "numZ" }, fields);
                ProgramWindow.Point(4, 3);
                BaseLine line = Assert.Single(Drawn<BaseLine>(view));
                AssertNear(new Vector3(2, 3, 0), line.StartPoint);
            });
        }

        /// <summary>The corner tool (trim of two lines) of the 2D graphics' editing tools, from the modification toolbar: the same
        /// line clicked as both lines changes nothing (it threw, building its preview from a corner that two such lines do
        /// not have), and a click ends the tool; a line and one that stops short of it are then brought to their corner.</summary>
        [Fact]
        public void TheCornerToolLeavesOneLineChosenTwiceAndJoinsTwoLines()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Line");
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(2, 0);
                ProgramWindow.Point(2.5, 0.5);
                ProgramWindow.Point(2.5, 2);
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == ResourceHelper.GetString("strEditTools"))).Checked = true;

                window.InvokeToolClickEvent(ResourceHelper.GetGuid("ToolTrimTwoLines").ToString());
                ClickAt(view, map.WCtoDC(new Vector3(1.3, 0, 0)));
                ClickAt(view, map.WCtoDC(new Vector3(1.7, 0, 0)));
                Assert.IsType<Editing.ToolTrimTwoLines>(CyApp.ActiveDocument.ToolStack.Peek());
                ClickAt(view, map.WCtoDC(new Vector3(1.5, 0.3, 0)));
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
                BaseLine first = Drawn<BaseLine>(view).Single(l => l.StartPoint.y == 0);
                AssertNear(new Vector3(2, 0, 0), first.EndPoint);

                window.InvokeToolClickEvent(ResourceHelper.GetGuid("ToolTrimTwoLines").ToString());
                ClickAt(view, map.WCtoDC(new Vector3(1.3, 0, 0)));
                ClickAt(view, map.WCtoDC(new Vector3(2.5, 1.3, 0)));
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
                AssertNear(new Vector3(2.5, 0, 0), first.EndPoint);
                AssertNear(new Vector3(2.5, 0, 0), Drawn<BaseLine>(view).Single(l => l != first).StartPoint);
            });
        }

        /// <summary>The split tool cuts a line where another crosses it; a line that only touches its end makes no
        /// piece there (it made one of no length, which the line itself became).</summary>
        [Fact]
        public void SplittingALineThatTouchesAnotherAtItsEnd()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Line");
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                foreach (Vector3 point in new[] { new Vector3(0, 0, 0), new Vector3(2, 0, 0), new Vector3(1, -1, 0), new Vector3(1, 1, 0), new Vector3(0, 0, 0), new Vector3(0, 1, 0) })
                    ProgramWindow.Point(point.x, point.y);
                while (!CyApp.ActiveDocument.ToolStack.IsEmpty)
                    ProgramWindow.Key(view, Keys.Escape);
                BaseLine line = Drawn<BaseLine>(view).Single(l => l.EndPoint.x == 2);
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == ResourceHelper.GetString("strEditTools"))).Checked = true;

                window.InvokeToolClickEvent(ResourceHelper.GetGuid("ToolSplitLines").ToString());
                ClickAt(view, map.WCtoDC(new Vector3(0.5, 0, 0)));
                ClickAt(view, map.WCtoDC(new Vector3(1.5, 0, 0)));
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
                AssertNear(new Vector3(0, 0, 0), line.StartPoint);
                AssertNear(new Vector3(1, 0, 0), line.EndPoint);
                Assert.Equal(3, Drawn<BaseLine>(view).Count);
            });
        }

        /// <summary>The trim tool of the 2D graphics' editing tools cuts a polyline at a line: the polyline chosen, a click
        /// beside every line finds no cutting line and changes nothing, a click on the line takes it (also where a dynamic
        /// reference line crosses it and the click snaps as an intersection: that took none), and a click on one side takes
        /// away what of the polyline lies there, its edge parallel to the line too (that edge was kept and stood alone).
        /// Undo gives the polyline back, step by step.</summary>
        [Fact]
        public void TrimmingAPolylineTakesAwayItsEdgeParallelToTheCuttingLine()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Polygon");
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("PolygonHow2").ToString());
                foreach (Vector3 point in new[] { new Vector3(0, 0, 0), new Vector3(2, 0, 0), new Vector3(2, 2, 0), new Vector3(0, 2, 0) })
                    ProgramWindow.Point(point.x, point.y);
                ProgramWindow.Key(view, Keys.Enter);
                BasePoly polyline = Assert.Single(Drawn<BasePoly>(view));
                StartTool(window, "Line");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("LineHow1").ToString());
                ProgramWindow.Point(1, -1);
                ProgramWindow.Point(1, 3);
                // Escape until no tool runs (the category's tools run below their how tools)
                while (!CyApp.ActiveDocument.ToolStack.IsEmpty)
                    ProgramWindow.Key(view, Keys.Escape);
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == ResourceHelper.GetString("strEditTools"))).Checked = true;

                window.InvokeToolClickEvent(ResourceHelper.GetGuid("ToolTrimLines").ToString());
                ClickAt(view, map.WCtoDC(new Vector3(0.5, 0, 0)));
                ClickAt(view, map.WCtoDC(new Vector3(3.3, 1.1, 0)));
                Assert.IsType<Editing.ToolTrimLines>(CyApp.ActiveDocument.ToolStack.Peek());
                Assert.Equal(4, polyline.Polygon.PointCount);
                Point onLine = map.WCtoDC(new Vector3(1, 0.5, 0));
                ProgramWindow.Mouse(view, "MouseMove", onLine.X, onLine.Y, MouseButtons.None);
                Assert.Equal(SnapData.SnapType.Intersection, CyApp.ActiveDocument.ToolStack.Peek().SnapInfo[0].Type);
                ClickAt(view, onLine);
                ClickAt(view, map.WCtoDC(new Vector3(1.5, 1, 0)));
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
                List<BasePoly> pieces = Drawn<BasePoly>(view);
                Assert.Equal(2, pieces.Count);
                foreach (BasePoly piece in pieces)
                {
                    Assert.Equal(2, piece.Polygon.PointCount);
                    Assert.All(piece.Polygon.Points.Cast<Vector3>(), p => Assert.True(p.x < 1 + 1e-9, "a point at " + p));
                }

                window.InvokeToolClickEvent("Undo");
                window.InvokeToolClickEvent("Undo");
                AssertNear(new Vector3(2, 2, 0), Assert.Single(Drawn<BasePoly>(view)).Polygon.Points[2]);
            });
        }

        /// <summary>The triangle tool makes a triangle of its points and goes on with the next one: its base
        /// tool answers the last point as Success, the name the triangle tool takes a complete triangle under.</summary>
        [Fact]
        public void TriangleOfThreePointsAndTheToolGoesOn()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, ResourceHelper.GetGuid("TriangleTool").ToString());
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("TriangleEquilateral").ToString());
                TriangleTool tool = Assert.IsType<TriangleTool>(CyApp.ActiveDocument.ToolStack.Peek());
                // the equilateral triangle is drawn over its base line: two points
                Assert.Equal(Tool.Result.GoOn, ProgramWindow.Point(0, 0));
                Assert.Empty(Drawn<BaseTriangle>(view));
                Assert.Equal(Tool.Result.None, ProgramWindow.Point(0.4, 0));
                AssertNear(new Vector3(0.2, 0.4 * Math.Sqrt(3) / 2, 0), Assert.Single(Drawn<BaseTriangle>(view)).Polygon.Points[2]);
                Assert.Same(tool, CyApp.ActiveDocument.ToolStack.Peek());
                Assert.Equal(0, tool.Count);
                // Enter with no new triangle begun makes none
                ProgramWindow.Key(view, Keys.Enter);
                Assert.Single(Drawn<BaseTriangle>(view));
            });
        }

        /// <summary>The isosceles triangle button draws an isosceles triangle (it drew the equilateral one, and the
        /// equilateral button this one): the base of two points and a third point whose distance from the base is the
        /// height, the apex over the base's middle; the tool goes on.</summary>
        [Fact]
        public void TheIsoscelesTriangleButtonDrawsOverItsBaseToTheHeightClicked()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, ResourceHelper.GetGuid("TriangleTool").ToString());
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("TriangleIsosceles").ToString());
                TriangleTool tool = Assert.IsType<TriangleTool>(CyApp.ActiveDocument.ToolStack.Peek());
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(1, 0);
                Assert.Empty(Drawn<BaseTriangle>(view));
                ProgramWindow.Point(0.3, 0.6);
                BaseTriangle triangle = Assert.Single(Drawn<BaseTriangle>(view));
                Assert.Equal(TriangleType.ISOCELES, triangle.TriangleType);
                AssertNear(new Vector3(0, 0, 0), triangle.Polygon.Points[0]);
                AssertNear(new Vector3(1, 0, 0), triangle.Polygon.Points[1]);
                AssertNear(new Vector3(0.5, 0.6, 0), triangle.Polygon.Points[2]);
                Assert.Same(tool, CyApp.ActiveDocument.ToolStack.Peek());
            });
        }

        /// <summary>Moving the mouse over the view while a tool draws its cursor, and releasing the cursor's drawing
        /// objects, leaves the program running.</summary>
        [Fact]
        public void MovingTheMouseWithAToolOnDrawsTheCursor()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Line");
                ClickAt(view, new Point(120, 120));
                for (int x = 120; x < 320; x += 20)
                {
                    ProgramWindow.Mouse(view, "MouseMove", x, 200, MouseButtons.None);
                    System.Windows.Forms.Application.DoEvents();
                }
                view.Refresh();
                GC.Collect();
                GC.WaitForPendingFinalizers();
                Assert.IsType<LineTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Assert.Equal(1, ((LineTool)CyApp.ActiveDocument.ToolStack.Peek()).Count);
            });
        }

        /// <summary>A polyline whose corner is clicked twice: the repeated point is dropped, and a click on the polyline
        /// selects it (an edge of no length left it without a hit outline).</summary>
        [Fact]
        public void APolylineWithAPointClickedTwiceIsSelectedByAClick()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, "Polygon");
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("PolygonHow2").ToString());
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(1, 0);
                ProgramWindow.Point(1, 0);
                ProgramWindow.Point(1, 1);
                ProgramWindow.Key(view, Keys.Enter);
                BasePoly polyline = Assert.Single(Drawn<BasePoly>(view));
                Assert.Equal(3, polyline.Polygon.PointCount);
                // (the polygon tool started with the category runs below the polyline's how tool)
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
                // (a second click on the spot steps from the detail's area on to the next object there)
                for (int click = 0; click < 2 && !CyApp.ActiveDocument.SelectedObjects.Contains(polyline); click++)
                {
                    ClickAt(view, ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(0.5, 0, 0)));
                    ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                }
                Assert.Equal(new IBaseObject[] { polyline }, CyApp.ActiveDocument.SelectedObjects.Cast<IBaseObject>().ToArray());
            });
        }

        /// <summary>The text tool in the drawing's view: an empty text answered first places none, the next text is
        /// placed in the view (its own, as the view's lines), a click on it selects it and Undo takes it back.</summary>
        [Fact]
        public void ATextPlacedInTheViewIsSelectedByAClick()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, null);
                window.InvokeToolClickEvent("TextHow1");
                foreach (string typed in new[] { "", "Entrance" })
                {
                    ProgramWindow.Answering(form =>
                    {
                        ProgramWindow.AllControls(form).OfType<TextBoxBase>().First().Text = typed;
                        return ProgramWindow.AllControls(form).OfType<Button>().FirstOrDefault(b => b.DialogResult == DialogResult.OK);
                    }, () => ProgramWindow.Point(0.1, 0.1));
                    Assert.Equal(typed == "" ? 0 : 1, Drawn<BText>(view).Count);
                }
                ProgramWindow.Key(view, Keys.Escape);
                BText text = Assert.Single(Drawn<BText>(view));

                // the text hangs below and to the right of its point
                Point onText = ((ViewMap2D)view.ViewMap).WCtoDC(text.Position) + new Size(10, 10);
                for (int click = 0; click < 2 && !CyApp.ActiveDocument.SelectedObjects.Contains(text); click++)
                {
                    ClickAt(view, onText);
                    ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                }
                Assert.Equal(new IBaseObject[] { text }, CyApp.ActiveDocument.SelectedObjects.Cast<IBaseObject>().ToArray());

                window.InvokeToolClickEvent("Undo");
                Assert.Empty(Drawn<BText>(view));
            });
        }

        /// <summary>A text placed with the text tool is moved, rotated and mirrored by the window's commands, and each
        /// undo takes one step back to where the text was before it.</summary>
        [Fact]
        public void TextMovedRotatedMirroredAndUndoneStepByStep()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocumentWithTool(window, null);
                window.InvokeToolClickEvent("TextHow1");
                ProgramWindow.Answering(form =>
                {
                    TextBoxBase box = ProgramWindow.AllControls(form).OfType<TextBoxBase>().FirstOrDefault();
                    if (box != null)
                        box.Text = "Entrance";
                    return ProgramWindow.AllControls(form).OfType<Button>().FirstOrDefault(b => b.DialogResult == DialogResult.OK);
                }, () => ProgramWindow.Point(0.1, 0.1));
                ProgramWindow.Key(view, Keys.Escape);
                BText text = Assert.Single(Drawn<BText>(view));
                // (selecting by a click is the lines' job; the text is selected as the document selects)
                CyApp.ActiveDocument.SelectObjects(new SelectionList { new Selection(text, 0.0) }, true);

                List<Matrix4> before = new List<Matrix4>();
                before.Add(new Matrix4(text.Transformation.Matrix));
                window.InvokeToolClickEvent("MoveSelectionPoint");
                ProgramWindow.Point(0.1, 0.1);
                ProgramWindow.Point(0.3, 0.2);
                AssertNear(new Vector3(0.3, 0.2, 0), text.Position);

                before.Add(new Matrix4(text.Transformation.Matrix));
                window.InvokeToolClickEvent("RotateSelectionViewPlane");
                ProgramWindow.Point(0.3, 0.2);
                ProgramWindow.Point(0.3, 0.5);
                Assert.NotEqual(before[1].XAxis.ToString(), text.Transformation.Matrix.XAxis.ToString());

                before.Add(new Matrix4(text.Transformation.Matrix));
                window.InvokeToolClickEvent("MirrorAxis");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0, 1);
                AssertNear(new Vector3(-0.3, 0.2, 0), text.Position);
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);

                for (int step = before.Count - 1; step >= 0; step--)
                {
                    window.InvokeToolClickEvent("Undo");
                    BText now = Assert.Single(Drawn<BText>(view));
                    AssertNear(before[step].Origin, now.Position);
                    AssertNear(before[step].XAxis, now.Transformation.Matrix.XAxis);
                }
            });
        }
    }
}
