using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PlugIns.Terrain.Excavation;
using Torvolio.Plugins.Terrain;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Terrain.Tests
{
    /// <summary>The terrain plug-in's jobs in the program's window, each on a new document.</summary>
    public class TerrainTests
    {
        /// <summary>File/New (its kind of project answered with OK); the user clicks into the new document's 2D
        /// view, which makes it the active view.</summary>
        static Document NewDocument(MDIParent window)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            Document doc = (Document)CyApp.DocList[CyApp.DocList.Count - 1];
            CyApp.ActivateView(window.MdiChildren.OfType<IView>().Last(v => v.Document == doc));
            System.Windows.Forms.Application.DoEvents();
            Assert.Same(doc, CyApp.ActiveDocument);
            return doc;
        }

        /// <summary>The height point tool (started as its click handler starts it) takes a click at (10, 10) on
        /// the 100 x 100 terrain, the height point dialog is confirmed at a height of 3, and the terrain made from
        /// the height point and its corners becomes a pyramid: its volume grows by area * height / 3.</summary>
        [Fact]
        public void HeightPointToolRaisesTheTerrainByAPyramid()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                BaseTerrain terrain = AECManager.GetEnvironment(doc).Terrain.TerrainObject;
                var terrainProps = (BaseTerrainProperties)terrain.Properties.GetTypedObject(typeof(BaseTerrainProperties));
                double before = terrain.GetVolume();
                doc.ToolStack.Push(new TerrainFormHeightPointToolPoint(doc, terrain.Foil, "Height point", null, Tool.ExclusiveMode.Exclusive), true);
                int pages = 0;
                ProgramWindow.Answering(dialog =>
                {
                    var page = ProgramWindow.AllControls(dialog).OfType<TerrainFormHeightPointPropertiesPage>().ToList();
                    pages = page.Count;
                    // the user types the height into the page's height editor
                    Control height = page.SelectMany(ProgramWindow.AllControls).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numHeight");
                    ProgramWindow.AllControls(height).OfType<TextBoxBase>().First().Text = "3";
                    return ProgramWindow.AllControls(dialog).OfType<Button>().First(b => b.Text.Replace("&", "") == "OK");
                }, () => ProgramWindow.Point(10, 10));

                Assert.Equal(1, pages);
                TerrainFormHeightPoint point = doc.FindBaseObjectsByType<TerrainFormHeightPoint>(false).Single();
                Assert.Equal(new Vector3(10, 10, 3), point.Props.Point);
                Assert.Equal(terrainProps.Width * terrainProps.Depth * 3.0 / 3.0, terrain.GetVolume() - before, 6);
            });
        }

        /// <summary>The six terrain shapers started with their buttons and fed their points (hill, hollow and plateau a
        /// rectangle, bank and drain a line, slope a rectangle and its direction): each dialog opens with no error logged and
        /// its page's labels and fields lie whole within the page; 3 typed as the 20 x 20 m hill's height raises the new
        /// terrain's volume from 5000 to 5299.226, the hill covering its whole rectangle. (The pages had no design size in their resources: each dialog logged a
        /// MissingManifestResourceException on opening and its page stayed 192 x 150, Height read "3.0", Segments "12" and
        /// "Combine with terrain" "Ad".)</summary>
        [Fact]
        public void TheTerrainShapersDialogsOpenWholeAndTheHillTakesItsHeight()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                BaseTerrain terrain = AECManager.GetEnvironment(doc).Terrain.TerrainObject;
                string log = Torvolio.PrilaZo.LogFileWriter.GetLogFileName();
                int logged = System.IO.File.Exists(log) ? System.IO.File.ReadAllText(log).Length : 0;
                var cut = new List<string>();
                var volumes = new List<double> { terrain.GetVolume() };
                foreach (var (shaper, page, points) in new[] { ("TerrainFormHillToolRect", typeof(TerrainFormHillPropertiesPage), 2),
                    ("TerrainFormHollowToolRect", typeof(TerrainFormHollowPropertiesPage), 2), ("TerrainFormPlateauToolRect", typeof(TerrainFormPlateauPropertiesPage), 2),
                    ("TerrainFormBankToolLine", typeof(TerrainFormBankPropertiesPage), 2), ("TerrainFormDrainToolLine", typeof(TerrainFormDrainPropertiesPage), 2),
                    ("TerrainFormSlopeToolRect", typeof(TerrainFormSlopePropertiesPage), 3) })
                {
                    var answered = ProgramWindow.Answering(dialog =>
                    {
                        Control shown = ProgramWindow.AllControls(dialog).Single(c => c.GetType() == page);
                        ProgramWindow.Misplaced(shown, cut);
                        if (volumes.Count == 1)
                            ProgramWindow.AllControls(shown.Controls.OfType<CyGUI.Controls.NumericEditor>().First()).OfType<TextBoxBase>().First().Text = "3";
                        return ProgramWindow.Confirm(dialog);
                    }, () =>
                    {
                        window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid(shaper).ToString());
                        foreach (var point in new[] { new Vector2(20, 20), new Vector2(40, 40), new Vector2(30, 60) }.Take(points))
                            ProgramWindow.Point(point.x, point.y);
                    });
                    Assert.Single(answered);
                    doc.ToolStack.AbortAllTools();
                    volumes.Add(terrain.GetVolume());
                }

                Assert.DoesNotContain("OnThreadException", System.IO.File.Exists(log) ? System.IO.File.ReadAllText(log).Substring(logged) : "");
                Assert.Empty(cut);
                Assert.Equal(5000, volumes[0], 3);
                Assert.Equal(5299.226, volumes[1], 3);
            });
        }

        /// <summary>The plateau button and a rectangle: the plateau's dialog shows its default slope of pi/4 as 45 degrees,
        /// as the other angle fields show an angle; 60 typed there and OK give the plateau a slope of 60 degrees. (The field
        /// was a plain number: it showed "1" and took the 60 as radians.)</summary>
        [Fact]
        public void ThePlateausSlopeFieldShowsAndTakesDegrees()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                string shown = null;
                ProgramWindow.Answering(dialog =>
                {
                    TextBoxBase slope = ProgramWindow.AllControls(ProgramWindow.AllControls(dialog).OfType<TerrainFormPlateauPropertiesPage>().Single()
                        .Controls.OfType<CyGUI.Controls.NumericEditor>().ElementAt(2)).OfType<TextBoxBase>().First();
                    shown = slope.Text;
                    slope.Text = "60";
                    return ProgramWindow.Confirm(dialog);
                }, () =>
                {
                    window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainFormPlateauToolRect").ToString());
                    ProgramWindow.Point(20, 20);
                    ProgramWindow.Point(40, 40);
                });

                Assert.Equal(45, double.Parse(shown.TrimEnd('°'), System.Globalization.CultureInfo.InvariantCulture), 6);
                Assert.Equal(60, Util.RadiansToDegrees(doc.FindBaseObjectsByType<TerrainFormPlateau>(false).Single().Props.Slope), 3);
            });
        }

        /// <summary>The bank button and a line from (20, 20) to (40, 40), 1 typed as the bank's segments in its dialog and
        /// OK: every height point of the bank's mesh has a height that is a number (with one segment its profile was
        /// sampled at 0 / 0 and its flank heights were not numbers).</summary>
        [Fact]
        public void ABankOfOneSegmentHasItsHeights()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                ProgramWindow.Answering(dialog =>
                {
                    var segments = ProgramWindow.AllControls(dialog).OfType<TerrainFormBankPropertiesPage>().Single()
                        .Controls.OfType<CyGUI.Controls.NumericEditor>().ElementAt(1);
                    ProgramWindow.AllControls(segments).OfType<TextBoxBase>().First().Text = "1";
                    return ProgramWindow.Confirm(dialog);
                }, () =>
                {
                    window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainFormBankToolLine").ToString());
                    ProgramWindow.Point(20, 20);
                    ProgramWindow.Point(40, 40);
                });
                doc.ToolStack.AbortAllTools();

                TerrainFormBank bank = doc.FindBaseObjectsByType<TerrainFormBank>(false).Single();
                Assert.Equal(1, bank.Props.Segments);
                Assert.NotEmpty(bank.HeightPoints);
                Assert.All(bank.HeightPoints, point => Assert.False(double.IsNaN(point.Position.z) || double.IsInfinity(point.Position.z), "height: " + point.Position.z));
            });
        }

        /// <summary>The terrain selected and its properties dialog opened with Edit/Properties: its page shows the
        /// terrain's foil's level above sea; the user types a sea level of 245 and a width of 50 and confirms with
        /// OK, and the terrain and its foil take them.</summary>
        [Fact]
        public void TheTerrainsDialogOpensFromEditProperties()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                BaseTerrain terrain = AECManager.GetEnvironment(doc).Terrain.TerrainObject;
                doc.SelectObject(terrain, true);
                var answered = ProgramWindow.Answering(dialog =>
                {
                    var numbers = ProgramWindow.AllControls(dialog).OfType<CyGUI.Controls.NumericEditor>().ToList();
                    ProgramWindow.AllControls(numbers.Single(n => n.Name == "numNN")).OfType<TextBoxBase>().First().Text = "245";
                    ProgramWindow.AllControls(numbers.Single(n => n.Name == "numWidth")).OfType<TextBoxBase>().First().Text = "50";
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent("EditProperties"));

                Assert.Single(answered);
                Assert.Equal(245, terrain.Foil.FoilProps.LevelAboveSea, 6);
                Assert.Equal(50, ((BaseTerrainProperties)terrain.Properties.GetTypedObject(typeof(BaseTerrainProperties))).Width, 6);
            });
        }

        /// <summary>A width of 50 given to the 100 x 100 terrain in its dialog and confirmed with OK: the terrain's
        /// solid is rebuilt at once, so its volume is half what it was.</summary>
        [Fact]
        public void AWidthTypedInTheTerrainsDialogRebuildsTheTerrain()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                BaseTerrain terrain = AECManager.GetEnvironment(doc).Terrain.TerrainObject;
                double before = terrain.GetVolume();
                doc.SelectObject(terrain, true);
                ProgramWindow.Answering(dialog =>
                {
                    var width = ProgramWindow.AllControls(dialog).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numWidth");
                    ProgramWindow.AllControls(width).OfType<TextBoxBase>().First().Text = "50";
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent("EditProperties"));

                Assert.Equal(before / 2, AECManager.GetEnvironment(doc).Terrain.TerrainObject.GetVolume(), 6);
            });
        }

        /// <summary>A width of 50 given to the terrain in its dialog, then Edit/Undo: the document's terrain is the one
        /// in the document again, 100 wide and built, and the height point tool clicked then places its point on it.</summary>
        [Fact]
        public void UndoOfTheTerrainsDialogGivesTheTerrainBack()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                doc.SelectObject(AECManager.GetEnvironment(doc).Terrain.TerrainObject, true);
                ProgramWindow.Answering(dialog =>
                {
                    var width = ProgramWindow.AllControls(dialog).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numWidth");
                    ProgramWindow.AllControls(width).OfType<TextBoxBase>().First().Text = "50";
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                window.InvokeToolClickEvent("Undo");

                BaseTerrain terrain = AECManager.GetEnvironment(doc).Terrain.TerrainObject;
                Assert.Same(doc.FoilShell, terrain.Foil);
                Assert.Equal(100, ((BaseTerrainProperties)terrain.Properties.GetTypedObject(typeof(BaseTerrainProperties))).Width, 6);
                double before = terrain.GetVolume();
                Assert.True(before > 0);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainContoursHow1").ToString());
                ProgramWindow.Answering(dialog =>
                {
                    var height = ProgramWindow.AllControls(dialog).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numHeight");
                    ProgramWindow.AllControls(height).OfType<TextBoxBase>().First().Text = "3";
                    return ProgramWindow.Confirm(dialog);
                }, () => ProgramWindow.Point(10, 10));
                Assert.True(AECManager.GetEnvironment(doc).Terrain.TerrainObject.GetVolume() > before);
            });
        }

        /// <summary>Height points of 3 at (-10, 10), -2 at (25, -25) and 1 at (30, 30), each placed with the height
        /// point button and its dialog's OK, get their height texts in the plan: a text of "3" metres belongs to the
        /// first point, in the point's foil. Undo takes the points back one by one, last first, each with its text and
        /// the terrain's volume of before it; Redo puts them back in turn. (Undo of one point took a point back and
        /// put it in again with the second Undo, the dialog having recorded a change of the point not yet inserted.)</summary>
        [Fact]
        public void HeightPointsGetTheirHeightTextsAndUndoTakesThemBackOneByOne()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                List<double> volumes = new List<double> { AECManager.GetEnvironment(doc).Terrain.TerrainObject.GetVolume() };
                foreach (double[] xyz in new[] { new[] { -10.0, 10, 3 }, new[] { 25.0, -25, -2 }, new[] { 30.0, 30, 1 } })
                {
                    window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainContoursHow1").ToString());
                    ProgramWindow.Answering(dialog =>
                    {
                        var height = ProgramWindow.AllControls(dialog).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numHeight");
                        ProgramWindow.AllControls(height).OfType<TextBoxBase>().First().Text = xyz[2].ToString();
                        return ProgramWindow.Confirm(dialog);
                    }, () => ProgramWindow.Point(xyz[0], xyz[1]));
                    volumes.Add(AECManager.GetEnvironment(doc).Terrain.TerrainObject.GetVolume());
                }

                TerrainFormHeightPoint point = doc.FindBaseObjectsByType<TerrainFormHeightPoint>(false).Single(p => p.Props.Point.z == 3);
                BHeightPointText text = doc.FindBaseObjectsByType<BHeightPointText>(false).Single(t => t.Parent == point);
                Assert.Same(point.Foil, text.Foil);
                Assert.StartsWith("3", text.TextProps.Text);
                foreach (string step in new[] { "Undo", "Undo", "Undo", "Redo", "Redo", "Redo" })
                {
                    int count = doc.FindBaseObjectsByType<TerrainFormHeightPoint>(false).Count + (step == "Undo" ? -1 : 1);
                    window.InvokeToolClickEvent(step);
                    Assert.Equal(new[] { -10.0, 25, 30 }.Take(count), doc.FindBaseObjectsByType<TerrainFormHeightPoint>(false).Select(p => p.Props.Point.x).OrderBy(x => x));
                    Assert.Equal(count, doc.FindBaseObjectsByType<BHeightPointText>(false).Count);
                    Assert.Equal(volumes[count], AECManager.GetEnvironment(doc).Terrain.TerrainObject.GetVolume(), 3);
                }
            });
        }

        /// <summary>A height point placed with the height point button, selected and deleted with Edit/Delete: its
        /// height text leaves the plan with it; Undo brings back both, the text belonging to the point.</summary>
        [Fact]
        public void ADeletedHeightPointTakesItsHeightTextWithIt()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainContoursHow1").ToString());
                ProgramWindow.Answering(dialog => ProgramWindow.Confirm(dialog), () => ProgramWindow.Point(10, 10));
                doc.SelectObject(doc.FindBaseObjectsByType<TerrainFormHeightPoint>(false).Single(), true);
                window.InvokeToolClickEvent("Delete");

                Assert.Empty(doc.FindBaseObjectsByType<TerrainFormHeightPoint>(false));
                Assert.Empty(doc.FindBaseObjectsByType<BHeightPointText>(false));
                window.InvokeToolClickEvent("Undo");
                TerrainFormHeightPoint point = doc.FindBaseObjectsByType<TerrainFormHeightPoint>(false).Single();
                Assert.Same(point, doc.FindBaseObjectsByType<BHeightPointText>(false).Single().Parent);
            });
        }

        /// <summary>A path drawn with the path polygon button along 20 m and 10 m (three points clicked, Enter
        /// pressed) at its width of 1 m: its properties dialog, opened with Edit/Properties, shows its area of 30 m².</summary>
        [Fact]
        public void APathsDialogShowsItsArea()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                DrawPath(window, new Vector2(10, 10), new Vector2(30, 10), new Vector2(30, 20));
                TerrainElementPath path = doc.FindBaseObjectsByType<TerrainElementPath>(false).Single();
                Assert.Equal(1, path.Props.Width, 6);
                doc.SelectObject(path, true);
                double area = 0;
                ProgramWindow.Answering(dialog =>
                {
                    area = ProgramWindow.AllControls(dialog).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numArea").Value;
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent("EditProperties"));

                Assert.Equal(30, area, 3);
            });
        }

        /// <summary>A path drawn with the path polygon button along 12 m at its width of 1 m, a height of 0.06 typed in its
        /// dialog and OK, then Edit/Undo: the path's centre line is the one drawn; Redo gives it the height again on that
        /// centre line; Undo again and OK on its dialog keep it a path of 12 m² on that centre line. (Undo made the path's
        /// widened outline its centre line, and the next OK built it as a band of 8 points of 18.75 m².)</summary>
        [Fact]
        public void UndoOfAPathsDialogGivesThePathItWas()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                DrawPath(window, new Vector2(10, 10), new Vector2(22, 10));
                Func<TerrainElementPath> path = () => doc.FindBaseObjectsByType<TerrainElementPath>(false).Single();
                Vector3[] drawn = path().Props.Poly.Points.ToArray();
                Action<string> dialog = height =>
                {
                    doc.SelectObject(path(), true);
                    ProgramWindow.Answering(form =>
                    {
                        Control edit = ProgramWindow.AllControls(form).Single(c => c.Name == "numHeight");
                        ProgramWindow.AllControls(edit).OfType<TextBoxBase>().First().Text = height;
                        return ProgramWindow.Confirm(form);
                    }, () => window.InvokeToolClickEvent("EditProperties"));
                };
                dialog("0.06");
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(drawn, path().Props.Poly.Points.ToArray());
                window.InvokeToolClickEvent("Redo");
                Assert.Equal(0.06, path().Props.Height, 6);
                Assert.Equal(drawn, path().Props.Poly.Points.ToArray());
                window.InvokeToolClickEvent("Undo");
                dialog("0.08");
                Assert.Equal(drawn, path().Props.Poly.Points.ToArray());
                Assert.Equal(12, path().Area, 3);
            });
        }

        /// <summary>The path polygon button, one point clicked and a double-click on the plan: no path is made and the
        /// tool ends (a path of the one point was built and threw out of the double-click); two points clicked and a
        /// double-click give the path.</summary>
        [Fact]
        public void ADoubleClickFinishesAPathOnlyWithTwoPoints()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                foreach (int count in new[] { 1, 2 })
                {
                    window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainElementPathToolPolygon").ToString());
                    foreach (Vector2 point in new[] { new Vector2(10, 10), new Vector2(30, 10) }.Take(count))
                        ProgramWindow.Point(point.x, point.y);
                    typeof(Control).GetMethod("OnDoubleClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                        .Invoke((Control)CyApp.ActiveView, new object[] { EventArgs.Empty });
                    Assert.Null(doc.ToolStack.Peek());
                    Assert.Equal(count - 1, doc.FindBaseObjectsByType<TerrainElementPath>(false).Count);
                }
            });
        }

        /// <summary>The height line button, a line of three points ended with a double-click and the hill's dialog
        /// cancelled; with the tool still on, a line of two points ended so and OK: the hill holds the two points of
        /// its own line (it held the cancelled line's three points before them).</summary>
        [Fact]
        public void AHeightLineDrawnAfterACancelledOneHoldsOnlyItsOwnPoints()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainContoursHow2").ToString());
                foreach (var (answer, points) in new[] { ("Cancel", new[] { new Vector2(10, 10), new Vector2(20, 30), new Vector2(30, 10) }),
                    ("OK", new[] { new Vector2(50, 50), new Vector2(70, 50) }) })
                    Assert.Single(ProgramWindow.Answering(answer, () =>
                    {
                        foreach (Vector2 point in points)
                            ProgramWindow.Point(point.x, point.y);
                        typeof(Control).GetMethod("OnDoubleClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                            .Invoke((Control)CyApp.ActiveView, new object[] { EventArgs.Empty });
                    }));

                TerrainFormHeightLine line = doc.FindBaseObjectsByType<TerrainFormHeightLine>(false).Single();
                Assert.Equal(2, line.Props.Points.Count);
                Assert.Equal(new Vector2(50, 50), new Vector2(line.Props.Points[0]));
            });
        }

        /// <summary>The outer wall spline button, three points clicked and a double-click on the plan: the wall's path
        /// runs from the first click to the last one (it stopped an eighth of the last span short of it).</summary>
        [Fact]
        public void ASplineOuterWallReachesItsLastPoint()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("OuterWallSpline").ToString());
                ProgramWindow.Point(10, 10);
                ProgramWindow.Point(30, 10);
                ProgramWindow.Point(30, 30);
                typeof(Control).GetMethod("OnDoubleClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                    .Invoke((Control)CyApp.ActiveView, new object[] { EventArgs.Empty });

                var path = doc.FindBaseObjectsByType<OuterWall>(true).Single().OuterWallProps.Path;
                Assert.Equal(new Vector2(10, 10), new Vector2(path[0].p1));
                Assert.Equal(new Vector2(30, 30), new Vector2(path[path.Count - 1].p2));
            });
        }

        /// <summary>A path drawn with the path polygon button: the points clicked, the mouse moved over the plan and
        /// Enter pressed.</summary>
        static void DrawPath(MDIParent window, params Vector2[] points)
        {
            window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainElementPathToolPolygon").ToString());
            foreach (Vector2 point in points)
                ProgramWindow.Point(point.x, point.y);
            ProgramWindow.Mouse((Control)CyApp.ActiveView, "MouseMove", 200, 200, MouseButtons.None);
            ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Enter);
        }

        /// <summary>Two paths of 1 m width drawn with the path polygon button, along 20 m and 10 m (30 m²) and along 10 m
        /// and 5 m (15 m²), then the terrain volume button: on its "Terrain elements" page the user clicks the terrain,
        /// with every element below it checked, and the page's area is that of both paths, 45 m² (it showed the last
        /// element's area only).</summary>
        [Fact]
        public void TheTerrainElementsPageAddsTheAreasOfItsElements()
        {
            ProgramWindow.Run(window =>
            {
                NewDocument(window);
                DrawPath(window, new Vector2(10, 10), new Vector2(30, 10), new Vector2(30, 20));
                DrawPath(window, new Vector2(40, 40), new Vector2(50, 40), new Vector2(50, 45));
                double area = -1;
                bool[] checkedElements = null;
                ProgramWindow.Answering(dialog =>
                {
                    CyDialogPageContainer pages = ProgramWindow.AllControls(dialog).OfType<CyDialogPageContainer>().Single();
                    pages.SelectedPageNode = pages.PageNodes.Cast<CyPageNode>().Single(node => node.DialogPage is TerrainElementsPropertiesPage);
                    System.Windows.Forms.Application.DoEvents();
                    TreeView tree = ProgramWindow.AllControls(pages.SelectedPageNode.DialogPage).OfType<TreeView>().Single();
                    System.Drawing.Rectangle terrain = tree.Nodes[0].Bounds;
                    ProgramWindow.Click(tree, terrain.X + terrain.Width / 2, terrain.Y + terrain.Height / 2);
                    checkedElements = tree.Nodes[0].Nodes.Cast<TreeNode>().Select(node => node.Checked).ToArray();
                    area = ProgramWindow.AllControls(tree.Parent).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numArea").Value;
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainVolume").ToString()));

                Assert.Equal(new[] { true, true }, checkedElements);
                Assert.Equal(45, area, 3);
            });
        }

        /// <summary>The north arrow button in a plan view (Window/New 2D view) opens the north arrow's dialog with its
        /// page; the direction of 90° chosen in its list and OK turn the document's north arrow to 90°.</summary>
        [Fact]
        public void TheNorthArrowButtonOpensItsDialog()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent("New2DView");
                ProgramWindow.Answering(dialog =>
                {
                    ProgramWindow.AllControls(dialog).OfType<ComboBox>().Single(c => c.Name == "cboRot").SelectedIndex = 90 / 5;
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("NorthArrow").ToString()));

                BNorthArrow arrow = doc.FindBaseObjectsByType<BNorthArrow>(false).Single();
                Assert.Equal(90, Util.RadiansToDegrees(((NorthArrowProperties)arrow.Properties.GetTypedObject(typeof(NorthArrowProperties))).Rotation), 6);
            });
        }

        /// <summary>The north arrow button in a plan view: in its dialog the option "Direction from list", chosen after the
        /// other, turns on the list of directions and turns off the turn buttons. (The captions stood the wrong way round:
        /// "Fixed direction" turned on the list, "Direction from list" the turn buttons.) Its groups are named and each of its
        /// fields shows its whole value (the group of the move buttons read "Pos box step", the step size field showed "1" of
        /// 1.000 and the Z scale field nothing).</summary>
        [Fact]
        public void TheNorthArrowsOptionNamedForTheListTurnsTheListOn()
        {
            ProgramWindow.Run(window =>
            {
                NewDocument(window);
                window.InvokeToolClickEvent("New2DView");
                bool[] enabled = null;
                List<string> groups = null, cut = null;
                ProgramWindow.Answering(dialog =>
                {
                    List<Control> controls = ProgramWindow.AllControls(dialog).ToList();
                    groups = ProgramWindow.AllControls(controls.OfType<NorthArrow.NorthArrowPropertiesPage>().Single()).OfType<GroupBox>().Select(g => g.Text).ToList();
                    cut = controls.OfType<CyGUI.Controls.NumericEditor>().Select(n => ProgramWindow.AllControls(n).OfType<TextBox>().Single())
                        .Where(t => t.Text.Length == 0 || TextRenderer.MeasureText(t.Text, t.Font).Width > t.ClientSize.Width).Select(t => t.Parent.Name + " '" + t.Text + "'").ToList();
                    // the other option first, then the one named for the list
                    foreach (RadioButton option in controls.OfType<RadioButton>().OrderBy(r => r.Text == "Direction from list"))
                        option.PerformClick();
                    enabled = new[] { controls.Single(c => c.Name == "cboRot").Enabled, controls.Single(c => c.Name == "pnlNorthFixed").Enabled };
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("NorthArrow").ToString()));
                Assert.Equal(new[] { true, false }, enabled);
                Assert.Empty(cut);
                Assert.Equal(new[] { "Rotation", "Size", "Move", "North" }, groups);
            });
        }

        /// <summary>The north arrow button in a plan view, the direction of 90° chosen in its dialog and OK: the open plan
        /// draws the arrow turned, the strokes of its "N" across the plan's y axis. (It kept drawing it pointing north.)</summary>
        [Fact]
        public void TheOpenPlanDrawsTheNorthArrowTurnedByItsDialog()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent("New2DView");
                ProgramWindow.Answering(dialog =>
                {
                    ProgramWindow.AllControls(dialog).OfType<ComboBox>().Single(c => c.Name == "cboRot").SelectedIndex = 90 / 5;
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("NorthArrow").ToString()));

                BNorthArrow arrow = doc.FindBaseObjectsByType<BNorthArrow>(false).Single();
                var strokes = ((ViewMan2D)CyApp.ActiveView.ViewMap.ViewMan).ObjectV2DDictionary[arrow].OfType<CyCore.V2D.V2DLine>().Select(l => l.Line).ToList();
                Assert.Equal(3, strokes.Count);
                Assert.All(strokes, l => Assert.True(Math.Abs(l.p2.x - l.p1.x) > Math.Abs(l.p2.y - l.p1.y), l.p1 + " " + l.p2));
            });
        }

        /// <summary>A north arrow placed with its button, selected and Edit/Properties: the user chooses a free direction
        /// ("Free direction"), types 90 into the rotation field and -2 into its Y and confirms with OK: the arrow turns
        /// 90° and stands at y = -2, below the origin. (The rotation field had no value type: it took the 90 as radians and
        /// turned the arrow 5156.62°; the position fields took only 0 to 100 and made the -2 a 0.)</summary>
        [Fact]
        public void NinetyAndMinusTwoTypedInTheNorthArrowsDialogTurnItAndPlaceItBelowTheOrigin()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent("New2DView");
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("NorthArrow").ToString()));
                BNorthArrow arrow = doc.FindBaseObjectsByType<BNorthArrow>(false).Single();
                doc.SelectObject(arrow, true);
                ProgramWindow.Answering(dialog =>
                {
                    ProgramWindow.AllControls(dialog).OfType<RadioButton>().Single(r => r.Name == "radNothFixedList").PerformClick();
                    Control rotation = ProgramWindow.AllControls(dialog).Single(c => c.Name == "numRotation");
                    ProgramWindow.AllControls(rotation).OfType<TextBoxBase>().First().Text = "90";
                    Control y = ProgramWindow.AllControls(dialog).Single(c => c.Name == "numY");
                    ProgramWindow.AllControls(y).OfType<TextBoxBase>().First().Text = "-2";
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent("EditProperties"));

                NorthArrowProperties placed = (NorthArrowProperties)arrow.Properties.GetTypedObject(typeof(NorthArrowProperties));
                Assert.Equal(90, Util.RadiansToDegrees(placed.Rotation), 6);
                Assert.Equal(-2, placed.Position.y, 6);
            });
        }

        /// <summary>An estate drawn with the estate rectangle button from (0, 0) to (20, 15), then the tool's Done: the
        /// tool ends and the one estate stays (Done read the second corner of the cleared points, threw, and the tool
        /// stayed).</summary>
        [Fact]
        public void DoneAfterAnEstateRectangleEndsTheTool()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("EstateHowRectangle").ToString());
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(20, 15);
                doc.ToolStack.Peek().Menu_DoneClick(null, EventArgs.Empty);

                Assert.Null(doc.ToolStack.Peek());
                Assert.Single(doc.FindBaseObjectsByType<BEstate>(true));
            });
        }

        /// <summary>An estate drawn with the estate rectangle button from (0, 0) to (20, 15), selected and Edit/Properties:
        /// its dialog opens with its border page and shows the estate's area of 300 m² and its perimeter of 70 m.</summary>
        [Fact]
        public void AnEstatesDialogShowsItsAreaAndBorder()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("EstateHowRectangle").ToString());
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(20, 15);
                doc.SelectObject(doc.FindBaseObjectsByType<BEstate>(true).Single(), true);
                double area = 0, perimeter = 0;
                int borderPages = 0;
                ProgramWindow.Answering(dialog =>
                {
                    var numbers = ProgramWindow.AllControls(dialog).OfType<CyGUI.Controls.NumericEditor>().ToList();
                    area = numbers.Single(n => n.Name == "numericEditorArea").Value;
                    perimeter = numbers.Single(n => n.Name == "numericEditorPerimeter").Value;
                    borderPages = ProgramWindow.AllControls(dialog).OfType<CyDialogPageContainer>().Single().PageNodes
                        .Cast<CyPageNode>().Count(node => node.DialogPage is TerrainBorderPropertiesPage);
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent("EditProperties"));

                Assert.Equal(1, borderPages);
                Assert.Equal(300, area, 6);
                Assert.Equal(70, perimeter, 6);
            });
        }

        /// <summary>An estate drawn with the estate spline button through (0, 0), (20, 0), (20, 15) and (0, 15), ended with
        /// Enter: its outline runs through every picked point, the last one too (the outline stopped short of the last
        /// point and cut its corner).</summary>
        [Fact]
        public void ASplineEstateReachesItsLastPoint()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("EstateToolSpline").ToString());
                var corners = new[] { new Vector2(0, 0), new Vector2(20, 0), new Vector2(20, 15), new Vector2(0, 15) };
                foreach (Vector2 corner in corners)
                    ProgramWindow.Point(corner.x, corner.y);
                ProgramWindow.Mouse((Control)CyApp.ActiveView, "MouseMove", 200, 200, MouseButtons.None);
                ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Enter);

                BEstate estate = doc.FindBaseObjectsByType<BEstate>(true).Single();
                Assert.True(estate.Props.IsSpline);
                foreach (Vector2 corner in corners)
                    Assert.Contains(estate.ElementPolygon.Points, p => Math.Abs(p.x - corner.x) < 1e-6 && Math.Abs(p.y - corner.y) < 1e-6);
            });
        }

        /// <summary>A height point placed with the height point button gets its cross in the plan at the size of its
        /// text on paper times the plan's scale (in a plan view opened with its button): well under a metre across.</summary>
        [Fact]
        public void AHeightPointsCrossIsTheSizeOfItsTextInThePlan()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent("New2DView");
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainContoursHow1").ToString());
                ProgramWindow.Answering(dialog => ProgramWindow.Confirm(dialog), () => ProgramWindow.Point(10, 10));

                TerrainFormHeightPoint point = doc.FindBaseObjectsByType<TerrainFormHeightPoint>(false).Single();
                // the label stands one half-arm of the cross below the point
                double across = 2 * (point.Props.Point.y - point.GetAutoPosition(0).y);
                Assert.InRange(across, 0.01, 1.0);
            });
        }

        /// <summary>A building pit: four walls drawn with the constructional parts' wall tool (10 x 8 m), the terrain
        /// raised over them by a height point of 2 m at their middle, then the terrain volume button: its excavation
        /// page shows the project's excavation (the building's part in the ground) beside its caption, and on none of
        /// the dialog's pages does one part lie over another.</summary>
        [Fact]
        public void TheExcavationPageShowsTheBuildingPit()
        {
            ProgramWindow.Run(window =>
            {
                NewDocument(window);
                // the walls are drawn in a plan view (Window/New 2D view)
                window.InvokeToolClickEvent("New2DView");
                var bars = window.Controls.OfType<Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<Infragistics.Win.UltraWinToolbars.ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<Infragistics.Win.UltraWinToolbars.ToolBase>().First(t => t.SharedProps.Caption == "Wall").Key);
                window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<Infragistics.Win.UltraWinToolbars.ToolBase>()
                    .First(t => t.SharedProps.Caption == "Point by point" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
                foreach (double[] corner in new[] { new[] { 0.0, 0 }, new[] { 10.0, 0 }, new[] { 10.0, 8 }, new[] { 0.0, 8 }, new[] { 0.0, 0 } })
                    ProgramWindow.Point(corner[0], corner[1]);
                ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Escape);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainContoursHow1").ToString());
                ProgramWindow.Answering(dialog =>
                {
                    var height = ProgramWindow.AllControls(dialog).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numHeight");
                    ProgramWindow.AllControls(height).OfType<TextBoxBase>().First().Text = "2";
                    return ProgramWindow.Confirm(dialog);
                }, () => ProgramWindow.Point(5, 4));

                CyUserDialogPage[] pages = null;
                ExcavationPropertiesPage page = null;
                double excavation = 0;
                ProgramWindow.Answering(dialog =>
                {
                    pages = ProgramWindow.AllControls(dialog).OfType<CyDialogPageContainer>().Single().PageNodes
                        .Cast<CyPageNode>().Select(node => node.DialogPage).ToArray();
                    page = pages.OfType<ExcavationPropertiesPage>().Single();
                    excavation = ProgramWindow.AllControls(page).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numProjectExcavation").Value;
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainVolume").ToString()));

                Assert.True(excavation > 100, "excavation: " + excavation);
                Assert.NotEmpty(ProgramWindow.AllControls(page).Single(c => c.Name == "lblExcavationOverall").Text);
                Assert.Equal(3, pages.Length);
                foreach (Control parent in pages.SelectMany(p => new Control[] { p }.Concat(ProgramWindow.AllControls(p).OfType<GroupBox>())))
                {
                    Control[] parts = parent.Controls.Cast<Control>().ToArray();
                    Assert.All(parts, a => Assert.DoesNotContain(parts, b => b != a && b.Bounds.IntersectsWith(a.Bounds)));
                }
            });
        }

        /// <summary>The terrain volume (what its tool does on a click): the excavation dialog opens over the
        /// window with its three pages, each with its picture, and the volumes page lists the building and the
        /// terrain excavations with their sums.</summary>
        [Fact]
        public void TerrainVolumeOpensWithItsPages()
        {
            ProgramWindow.Run(window =>
            {
                NewDocument(window);
                CyUserDialogPage[] pages = null;
                int rows = 0;
                var answered = ProgramWindow.Answering(dialog =>
                {
                    pages = ProgramWindow.AllControls(dialog).OfType<CyDialogPageContainer>().Single().PageNodes
                        .Cast<CyPageNode>().Select(node => node.DialogPage).ToArray();
                    rows = pages.OfType<ExcavationVolumesPage>().SelectMany(ProgramWindow.AllControls).OfType<DataGridView>()
                        .Sum(grid => ((BindingSource)grid.DataSource).Count);
                    return ProgramWindow.AllControls(dialog).OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "OK");
                }, () => new ExcavationProperties().ShowDialog());

                Assert.Single(answered);
                Assert.Single(pages.OfType<ExcavationPropertiesPage>());
                Assert.Single(pages.OfType<TerrainElementsPropertiesPage>());
                Assert.Single(pages.OfType<ExcavationVolumesPage>());
                Assert.All(pages, page => Assert.NotNull(page.ListImage));
                Assert.True(rows >= 4, "volume rows: " + rows);
            });
        }

        /// <summary>A fence drawn with the fence polygon button: three points clicked, the mouse moved over the plan
        /// and Enter pressed; its dialog is confirmed with OK and the fence stands in the model along the two edges,
        /// built with its segments; Undo takes it back.</summary>
        [Fact]
        public void AFenceDrawnAlongAPolygonIsBuiltAndUndone()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("FencePolyHorizontal").ToString());
                var answered = ProgramWindow.Answering(dialog => ProgramWindow.Confirm(dialog), () =>
                {
                    ProgramWindow.Point(10, 10);
                    ProgramWindow.Point(30, 10);
                    ProgramWindow.Point(30, 20);
                    ProgramWindow.Mouse((Control)CyApp.ActiveView, "MouseMove", 200, 200, MouseButtons.None);
                    ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Enter);
                });

                Assert.Single(answered);
                BaseFence fence = doc.FindBaseObjectsByType<BaseFence>(true).Single();
                Assert.Equal(2, fence.FenceProps.Path.Count);
                Assert.Equal(2, fence.FenceProps.SegmentedPath.Count);
                Assert.NotEmpty(fence.FenceProps.Segments);
                window.InvokeToolClickEvent("Undo");
                Assert.Empty(doc.FindBaseObjectsByType<BaseFence>(true));
            });
        }

        /// <summary>A fence drawn with the fence polygon button, 1.75 typed as its height in its dialog, selected and
        /// Edit/Properties: each part of its page lies in the part of the page that the dialog shows, and the dialog on the
        /// screen; its height reads "1.750 m", and its pole's profile names its fields Height and Width. (The dialog was as
        /// high as its page and the page's header, but a page stands one pixel below the header: the fence's tabs lost
        /// their bottom edge. The fence's length fields had no value type: the height read "2", with no unit. The pole's
        /// profile, in the YZ plane, named both fields Width.)</summary>
        [Fact]
        public void TheFencesDialogShowsTheWholeFencePageAndItsHeightInMetres()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("FencePolyHorizontal").ToString());
                ProgramWindow.Answering(dialog =>
                {
                    ProgramWindow.AllControls(ProgramWindow.AllControls(dialog).Single(c => c.Name == "nedSegmentHeight")).OfType<TextBoxBase>().First().Text = "1.75";
                    return ProgramWindow.Confirm(dialog);
                }, () =>
                {
                    ProgramWindow.Point(10, 10);
                    ProgramWindow.Point(30, 10);
                    ProgramWindow.Mouse((Control)CyApp.ActiveView, "MouseMove", 200, 200, MouseButtons.None);
                    ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Enter);
                });
                doc.ToolStack.AbortAllTools();
                doc.SelectObject(doc.FindBaseObjectsByType<BaseFence>(true).Single(), true);
                var cut = new System.Collections.Generic.List<string>();
                string shownHeight = null, poleLabels = null;
                ProgramWindow.Answering(form =>
                {
                    Control page = ProgramWindow.AllControls(form).OfType<Torvolio.PlugIns.Terrain.PathConstruction.BaseFencePropertiesPage>().Single();
                    System.Drawing.Rectangle shown = page.Parent.RectangleToScreen(page.Parent.ClientRectangle);
                    cut.AddRange(page.Controls.Cast<Control>().Where(c => c.Visible && !shown.Contains(page.RectangleToScreen(c.Bounds))).Select(c => c.Name + c.Bounds));
                    if (!Screen.FromControl(form).Bounds.Contains(form.Bounds))
                        cut.Add(form.Text + form.Bounds);
                    Control height = ProgramWindow.AllControls(page).Single(c => c.Name == "nedSegmentHeight");
                    shownHeight = ProgramWindow.AllControls(height).OfType<TextBoxBase>().First().Text + " " + ProgramWindow.AllControls(height).Single(c => c.Name == "lblUnit").Text;
                    Control pole = ProgramWindow.AllControls(page).Single(c => c.Name == "ctlPoleProfile");
                    poleLabels = ProgramWindow.AllControls(pole).Single(c => c.Name == "lblHeight").Text + ", " + ProgramWindow.AllControls(pole).Single(c => c.Name == "lblWidth").Text;
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Empty(cut);
                Assert.Equal("1.750 m", shownHeight);
                Assert.Equal("Height, Width", poleLabels);
            });
        }

        /// <summary>The fence button that offers a plane: the plane chooser on top of the fence tool takes a click in
        /// the plan, and the fence tool goes on under it; three points clicked, Enter pressed and its dialog confirmed
        /// with OK: the fence stands in the model along the two edges.</summary>
        [Fact]
        public void AFenceIsDrawnOnAChosenPlane()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("FencePolyPlane").ToString());
                ProgramWindow.Mouse((Control)CyApp.ActiveView, "MouseMove", 100, 100, MouseButtons.None);
                ProgramWindow.Point(5, 5);
                Assert.IsType<Torvolio.PlugIns.Terrain.PathConstruction.FenceToolPolygon>(doc.ToolStack.Peek());
                var answered = ProgramWindow.Answering(dialog => ProgramWindow.Confirm(dialog), () =>
                {
                    ProgramWindow.Point(10, 10);
                    ProgramWindow.Point(30, 10);
                    ProgramWindow.Point(30, 20);
                    ProgramWindow.Mouse((Control)CyApp.ActiveView, "MouseMove", 200, 200, MouseButtons.None);
                    ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Enter);
                });

                Assert.Single(answered);
                Assert.Equal(2, doc.FindBaseObjectsByType<BaseFence>(true).Single().FenceProps.Path.Count);
            });
        }

        /// <summary>A bed's properties as the next start registers them, read from the defaults this start saved (the
        /// bed's one saved material): their dialog opens with the material field naming that material (the second entry
        /// of the list was picked, past its end, and the page threw).</summary>
        [Fact]
        public void ABedsDialogShowsItsOneMaterial()
        {
            ProgramWindow.Run(window =>
            {
                NewDocument(window);
                var props = new TerrainElementBedProperties();
                props.ReadDefaults(new CyDialogDefaultsEventArgs(props, false));
                Assert.Single(props.Materials);
                string material = null;
                var answered = ProgramWindow.Answering(dialog =>
                {
                    material = ProgramWindow.AllControls(dialog).OfType<Torvolio.CaltaRa.Materials.AECMaterialSelector>().Single().Text;
                    return ProgramWindow.Confirm(dialog);
                }, () => props.ShowDialog());

                Assert.Single(answered);
                Assert.Equal(props.Material.Name, material);
            });
        }

        /// <summary>A river drawn with the river polygon button and a pond with the water polygon button (three points
        /// clicked, Enter pressed), each selected and Edit/Properties: a click on the page's line sample and OK in the
        /// line dialog enable the dialog's Apply button (the line and fill samples' changes reached no handler, so the
        /// page's data stayed unchanged and Apply off).</summary>
        [Fact]
        public void ALineChangedOnAWatersPageEnablesApply()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                var applyEnabled = new List<bool>();
                foreach (string tool in new[] { "TerrainElementRiverToolPolygon", "TerrainElementWaterToolPolygon" })
                {
                    window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid(tool).ToString());
                    ProgramWindow.Point(10, 10);
                    ProgramWindow.Point(30, 10);
                    ProgramWindow.Point(30, 20);
                    ProgramWindow.Mouse((Control)CyApp.ActiveView, "MouseMove", 200, 200, MouseButtons.None);
                    ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Enter);
                    doc.ToolStack.AbortAllTools();
                    doc.SelectObject(doc.FindBaseObjectsByType<TerrainElementWater>(false).Last(), true);
                    bool clicked = false;
                    ProgramWindow.Answering(form =>
                    {
                        if (form is Torvolio.CyGUI.Drawing.LinePropertiesDialog)
                            return ProgramWindow.Confirm(form);
                        if (!clicked)
                        {
                            // the user clicks the line sample, which opens the line dialog over the page
                            clicked = true;
                            Control sample = ProgramWindow.AllControls(form).OfType<Torvolio.CyGUI.Drawing.LinePropertiesPreview>().Single();
                            form.BeginInvoke((MethodInvoker)(() => typeof(Control).GetMethod("OnClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                                .Invoke(sample, new object[] { EventArgs.Empty })));
                            return null;
                        }
                        if (System.Windows.Forms.Application.OpenForms.Cast<Form>().Count(f => f.Modal && f.Visible) > 1)
                            return null;
                        applyEnabled.Add(ProgramWindow.AllControls(form).Single(c => c.Name == "btnApply").Enabled);
                        return ProgramWindow.Confirm(form);
                    }, () => window.InvokeToolClickEvent("EditProperties"));
                }

                Assert.Equal(new[] { true, true }, applyEnabled);
            });
        }

        /// <summary>A fence drawn with the fence polygon button by its points alone: three points given and Enter pressed
        /// with the mouse not moved over the plan; its dialog is confirmed with OK and the fence stands along the two edges
        /// (the outline that only the cursor's drawing had made was missing, and finishing the fence threw).</summary>
        [Fact]
        public void AFenceIsFinishedWithoutTheMouseOverThePlan()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("FencePolyHorizontal").ToString());
                var answered = ProgramWindow.Answering(dialog => ProgramWindow.Confirm(dialog), () =>
                {
                    ProgramWindow.Point(10, 10);
                    ProgramWindow.Point(30, 10);
                    ProgramWindow.Point(30, 20);
                    ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Enter);
                });

                Assert.Single(answered);
                Assert.Equal(2, doc.FindBaseObjectsByType<BaseFence>(true).Single().FenceProps.Path.Count);
            });
        }

        /// <summary>A fence drawn with the fence polygon button, selected and Edit/Properties; on its page "Use object 3D"
        /// ticked: the object file's browse button and Cancel in its file dialog leave the final file as it was, and the
        /// final file's browse button and a file chosen in its file dialog make that file the final file (the final file
        /// was set at once to the value its field had had from the start, the object file's).</summary>
        [Fact]
        public void TheFencesFinalFileIsTheFileChosen()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                string chosen = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Gate.cyg");
                System.IO.File.Copy(System.IO.Path.Combine(Torvolio.PrilaZo.GlobalConfig.CatalogPath, "Objects", "Aussen", "Haus", "Balkon", "Typ01", "gel01.cyg"), chosen, true);
                window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("FencePolyHorizontal").ToString());
                ProgramWindow.Answering(dialog => ProgramWindow.Confirm(dialog), () =>
                {
                    ProgramWindow.Point(10, 10);
                    ProgramWindow.Point(30, 10);
                    ProgramWindow.Mouse((Control)CyApp.ActiveView, "MouseMove", 200, 200, MouseButtons.None);
                    ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Enter);
                });
                doc.ToolStack.AbortAllTools();
                doc.SelectObject(doc.FindBaseObjectsByType<BaseFence>(true).Single(), true);
                var finalFiles = new List<string>();
                int step = 0;
                ProgramWindow.Answering(form =>
                {
                    var page = ProgramWindow.AllControls(form).OfType<Torvolio.PlugIns.Terrain.PathConstruction.BaseFencePropertiesPage>().SingleOrDefault();
                    if (page == null)
                    {
                        // the file dialog: cancelled the first time, the file chosen the second time
                        if (step == 1)
                            return form.CancelButton as Button;
                        return ProgramWindow.Confirm(form, System.IO.Path.GetDirectoryName(chosen), System.IO.Path.GetFileName(chosen));
                    }
                    if (System.Windows.Forms.Application.OpenForms.Cast<Form>().Count(f => f.Modal && f.Visible) > 1)
                        return null;
                    finalFiles.Add(((Torvolio.CaltaRa.Elements.Fence.BaseFenceProperties)page.Data).FinalFile);
                    if (step == 2)
                        return ProgramWindow.Confirm(form);
                    step++;
                    if (step == 1)
                    {
                        // the user opens the tab of all segments and ticks "Use object 3D" there
                        TabPage all = ProgramWindow.AllControls(page).OfType<TabPage>().Single(t => t.Name == "pageAllSegments");
                        ((TabControl)all.Parent).SelectedTab = all;
                        ProgramWindow.AllControls(all).OfType<CheckBox>().Single(c => c.Name == "chkUseObject3D").Checked = true;
                    }
                    Button browse = ProgramWindow.AllControls(page).OfType<Button>().Single(b => b.Name == (step == 1 ? "btnBrowse2" : "btnBrowse"));
                    form.BeginInvoke((MethodInvoker)browse.PerformClick);
                    return null;
                }, () => window.InvokeToolClickEvent("EditProperties"));

                Assert.Equal(3, finalFiles.Count);
                Assert.Equal(finalFiles[0], finalFiles[1]);
                Assert.Equal(chosen, finalFiles[2]);
            });
        }
    }
}
