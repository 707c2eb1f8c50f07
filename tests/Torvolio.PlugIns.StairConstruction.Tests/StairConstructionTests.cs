using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI.Controls;
using Torvolio.DalbeNia;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;
using Torvolio.PlugIns.ConstructionalParts.Ceiling;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.StairConstruction.Tests
{
    /// <summary>The stair tools in the program's window: a new document (a storey of 2.8 m), the stair category's
    /// tools clicked, points fed through the tool's input, the walking line ended by a double click in the 2D view
    /// and the stair dialog answered with OK.</summary>
    public class StairConstructionTests
    {
        /// <summary>File/New (its kind of project answered with OK), then a plan view of it (Window/New 2D view: the
        /// new document's own view is a thermal bridge detail); the user clicks into it, which makes it the active
        /// view.</summary>
        static Document NewDocument(MDIParent window)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            Document doc = (Document)CyApp.DocList[CyApp.DocList.Count - 1];
            CyApp.ActivateView(window.MdiChildren.OfType<IView>().Last(v => v.Document == doc));
            System.Windows.Forms.Application.DoEvents();
            Assert.Same(doc, CyApp.ActiveDocument);
            return doc;
        }

        /// <summary>Draws a walking line with the stair tool of the given how-tool, ends it and answers the dialog
        /// with OK; returns the number of steps the dialog showed.</summary>
        static double DrawStair(MDIParent window, string howTool, params double[] xy)
        {
            window.InvokeToolClickEvent(ResourceHelper.GetGuid("StairConstruction").ToString());
            window.InvokeToolClickEvent(ResourceHelper.GetGuid("StairConObject").ToString());
            window.InvokeToolClickEvent(ResourceHelper.GetGuid(howTool).ToString());
            for (int i = 0; i < xy.Length; i += 2)
                ProgramWindow.Point(xy[i], xy[i + 1]);
            double shownSteps = 0;
            IView view = CyApp.ActiveView;
            ProgramWindow.Answering(dialog =>
            {
                shownSteps = ProgramWindow.AllControls(dialog).OfType<NumericEditor>().Single(n => n.Name == "numStairSteps").Value;
                return ProgramWindow.AllControls(dialog).OfType<Button>().First(b => b.Text.Replace("&", "") == "OK");
            }, () => ((IViewMapGeo)view.ViewMap).OnDoubleClick(view, EventArgs.Empty));
            return shownSteps;
        }

        static BaseStairProperties PropsOf(BaseStair stair) =>
            (BaseStairProperties)stair.Properties.GetTypedObject(typeof(BaseStairProperties));

        /// <summary>The storey's node made active in the explorer's tree, then the explorer's Properties: the height
        /// typed on the storey's page, OK.</summary>
        static void SetStoryHeight(MDIParent window, BStory story, double height)
        {
            DocumentViewer explorer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
            Func<IEnumerable<UltraTreeNode>, IEnumerable<UltraTreeNode>> all = null;
            all = nodes => nodes.SelectMany(n => new[] { n }.Concat(all(n.Nodes.Cast<UltraTreeNode>())));
            UltraTreeNode node = ProgramWindow.AllControls(explorer).OfType<UltraTree>().SelectMany(t => all(t.Nodes.Cast<UltraTreeNode>())).First(n => n.Tag == story);
            node.Control.ActiveNode = node;
            ToolStripItem properties = ProgramWindow.AllControls(explorer).OfType<ToolStrip>().SelectMany(s => s.Items.Cast<ToolStripItem>())
                .First(i => i.Tag is ToolBase t && t.Key == "Properties" && i.Available);
            ProgramWindow.Answering(form =>
            {
                ProgramWindow.AllControls(form).OfType<NumericEditor>().Single(n => n.Name == "numHeight").Value = height;
                return ProgramWindow.AllControls(form).OfType<Button>().First(b => b.Text.Replace("&", "") == "OK");
            }, properties.PerformClick);
        }

        /// <summary>A ceiling drawn over the storey (with the ceiling tool of the constructional parts), then a
        /// straight stair of 3.5 m by two points: its steps follow 2 * rise + going = 0.63 (15 risers on goings of
        /// 0.25) and it cuts its opening into the ceiling: a ceiling hole that the ceiling holds, cut out of the
        /// ceiling's solid.</summary>
        [Fact]
        public void StraightStairUnderACeilingCutsItsOpening()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                // The ceiling tool started as its click handler starts it (the window does not list the
                // constructional parts' tools yet).
                doc.ToolStack.Push(new CeilingToolRectangle(doc, CyApp.ActiveView.ActiveFoil, "Ceiling", null, Tool.ExclusiveMode.Exclusive), true);
                ProgramWindow.Point(-1, -2);
                ProgramWindow.Point(6, 3);
                doc.ToolStack.Pop(Tool.Result.Exit);
                BaseCeiling ceiling = Assert.Single(doc.FindBaseObjectsByType<BaseCeiling>(false));
                double volume = ceiling.GetVolume();

                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);

                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                BaseStairProperties props = PropsOf(stair);
                Assert.Equal(15, props.StairSteps);
                Assert.Equal(2.8 / 15, props.StepHeight, 6);
                Assert.Equal(0.25, props.Going, 6);
                BaseHole hole = Assert.IsType<BaseHole>(stair.Aperture);
                Assert.Equal(HoleType.Ceiling, hole.HoleProps.HoleType);
                Assert.Contains(hole, ceiling.Openings.Cast<object>());
                Assert.Equal(volume - hole.Width * hole.Height * ceiling.Thickness, ceiling.GetVolume(), 6);
            });
        }

        /// <summary>A stair that cut its opening into the ceiling, selected and deleted with the Delete tool: its
        /// opening goes with it, no ceiling hole is left in the document nor in the ceiling's openings.</summary>
        [Fact]
        public void DeletedStairTakesItsOpeningWithIt()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                doc.ToolStack.Push(new CeilingToolRectangle(doc, CyApp.ActiveView.ActiveFoil, "Ceiling", null, Tool.ExclusiveMode.Exclusive), true);
                ProgramWindow.Point(-1, -2);
                ProgramWindow.Point(6, 3);
                doc.ToolStack.Pop(Tool.Result.Exit);
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.IsType<BaseHole>(stair.Aperture);

                doc.SelectObject(stair, true);
                ((Control)CyApp.ActiveView).Focus();
                window.InvokeToolClickEvent("Delete");
                Assert.Empty(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Empty(doc.FindBaseObjectsByType<BaseHole>(false));
                Assert.Empty(doc.FindBaseObjectsByType<BaseCeiling>(false).Cast<BaseCeiling>().Single().Openings);
            });
        }

        /// <summary>A stair under a ceiling deleted with the Delete tool, then Undo: the stair is back with its opening,
        /// which the ceiling holds and which is cut out of the ceiling's solid again.</summary>
        [Fact]
        public void DeletedStairComesBackWithItsOpeningOnUndo()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                doc.ToolStack.Push(new CeilingToolRectangle(doc, CyApp.ActiveView.ActiveFoil, "Ceiling", null, Tool.ExclusiveMode.Exclusive), true);
                ProgramWindow.Point(-1, -2);
                ProgramWindow.Point(6, 3);
                doc.ToolStack.Pop(Tool.Result.Exit);
                BaseCeiling ceiling = Assert.Single(doc.FindBaseObjectsByType<BaseCeiling>(false));
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                double volume = ceiling.GetVolume();

                doc.SelectObject(stair, true);
                ((Control)CyApp.ActiveView).Focus();
                window.InvokeToolClickEvent("Delete");
                Assert.Empty(doc.FindBaseObjectsByType<BaseStair>(false));
                window.InvokeToolClickEvent("Undo");

                Assert.Same(stair, Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false)));
                BaseHole hole = Assert.IsType<BaseHole>(stair.Aperture);
                Assert.Same(hole, Assert.Single(doc.FindBaseObjectsByType<BaseHole>(false)));
                Assert.Same(hole, Assert.Single(ceiling.Openings.Cast<object>()));
                Assert.Equal(volume, ceiling.GetVolume(), 6);
            });
        }

        /// <summary>A stair drawn under a ceiling, then one Undo: the stair goes with its opening, the ceiling holds no
        /// hole any more.</summary>
        [Fact]
        public void OneUndoTakesBackADrawnStairWithItsOpening()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                doc.ToolStack.Push(new CeilingToolRectangle(doc, CyApp.ActiveView.ActiveFoil, "Ceiling", null, Tool.ExclusiveMode.Exclusive), true);
                ProgramWindow.Point(-1, -2);
                ProgramWindow.Point(6, 3);
                doc.ToolStack.Pop(Tool.Result.Exit);
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                Assert.IsType<BaseHole>(Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false)).Aperture);

                ((Control)CyApp.ActiveView).Focus();
                window.InvokeToolClickEvent("Undo");
                Assert.Empty(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Empty(doc.FindBaseObjectsByType<BaseHole>(false));
                Assert.Empty(doc.FindBaseObjectsByType<BaseCeiling>(false).Cast<BaseCeiling>().Single().Openings);
            });
        }

        /// <summary>Two stairs that cut their openings into the ceiling, then their storey's height set to 3 m on the
        /// storey's page (the explorer's Properties on the storey, OK): each stair spreads its steps over the new
        /// height and rebuilds its opening, one ceiling hole a stair, which the ceiling holds in place of the old one.</summary>
        [Fact]
        public void StoryHeightChangedOnItsPageRebuildsTheStairAndItsOpening()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                doc.ToolStack.Push(new CeilingToolRectangle(doc, CyApp.ActiveView.ActiveFoil, "Ceiling", null, Tool.ExclusiveMode.Exclusive), true);
                ProgramWindow.Point(-1, -2);
                ProgramWindow.Point(6, 6);
                doc.ToolStack.Pop(Tool.Result.Exit);
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                DrawStair(window, "StairConObjectHow1", 0, 3, 3.5, 3);
                doc.ToolStack.AbortAllTools();
                BaseStair[] stairs = doc.FindBaseObjectsByType<BaseStair>(false).ToArray();
                Assert.Equal(2, stairs.Length);
                BStory story = stairs[0].ParentStory;

                SetStoryHeight(window, story, 3.0);

                Assert.Equal(3.0, story.Height, 6);
                List<BaseHole> holes = doc.FindBaseObjectsByType<BaseHole>(false);
                Assert.Equal(2, holes.Count);
                Assert.Equal(2, Assert.Single(doc.FindBaseObjectsByType<BaseCeiling>(false)).Openings.Cast<object>().Count());
                foreach (BaseStair each in stairs)
                {
                    Assert.Equal(3.0 / 15, PropsOf(each).StepHeight, 6);
                    Assert.Contains(Assert.IsType<BaseHole>(each.Aperture), holes);
                }
            });
        }

        /// <summary>A stair with landings on three points (4 m, then 3 m at a right angle): the dialog shows the
        /// steps worked out for the storey height, and the stair is inserted with two flights whose steps add up
        /// to its steps, with its solids.</summary>
        [Fact]
        public void StairWithLandingsOnThreePointsIsInsertedWithItsSteps()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);

                double shownSteps = DrawStair(window, "StairConObjectHow3", 0, 0, 4, 0, 4, 3);

                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                BaseStairProperties props = PropsOf(stair);
                Assert.Equal(eStairType.stWinder, props.StairType);
                Assert.True(props.StairSteps > 10, "steps: " + props.StairSteps);
                Assert.Equal(props.StairSteps, (int)shownSteps);
                Assert.Equal(2.8, props.StairSteps * props.StepHeight, 6);
                Assert.Equal(2, stair.StairModel.Flights.Length);
                Assert.Equal(props.StairSteps, stair.StairModel.Flights.Sum(f => f.mProps.StairSteps));
                Assert.NotEmpty(stair.Solids);
            });
        }

        /// <summary>A stair under a ceiling widened to 1.2 m on its Stair page (Edit/Properties, OK): its opening
        /// widens with it and the ceiling's solid is cut by the wider opening. Then Undo: the stair is back at 0.95 m
        /// with its opening of that width, which the ceiling holds and which is cut out of the ceiling's solid; Redo
        /// gives the wide stair its wide opening in the ceiling.</summary>
        [Fact]
        public void UndoOfAWidthTypedInTheDialogGivesTheStairBackWithItsOpening()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                doc.ToolStack.Push(new CeilingToolRectangle(doc, CyApp.ActiveView.ActiveFoil, "Ceiling", null, Tool.ExclusiveMode.Exclusive), true);
                ProgramWindow.Point(-1, -2);
                ProgramWindow.Point(6, 3);
                doc.ToolStack.Pop(Tool.Result.Exit);
                BaseCeiling ceiling = Assert.Single(doc.FindBaseObjectsByType<BaseCeiling>(false));
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                double volume = ceiling.GetVolume();

                doc.SelectObject(Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false)), true);
                ProgramWindow.Answering(form =>
                {
                    CyGUI.Base.CyPageDialog dialog = (CyGUI.Base.CyPageDialog)form;
                    CyGUI.Base.CyPageNode node = dialog.PageContainer.PageNodes.Cast<CyGUI.Base.CyPageNode>().First(n => n.DialogPage is BaseStairPropertiesPage);
                    dialog.PageContainer.SelectedPageNode = node;
                    TextBox width = ProgramWindow.AllControls(ProgramWindow.AllControls(node.DialogPage).First(c => c.Name == "numStairWidth")).OfType<TextBox>().Single();
                    Focus(width, "OnEnter");
                    width.Text = 1.2.ToString(System.Globalization.CultureInfo.CurrentCulture);
                    Focus(width, "OnLeave");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Equal(1.2, PropsOf(Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false))).StairWidth, 6);
                BaseHole wide = Assert.Single(doc.FindBaseObjectsByType<BaseHole>(false));
                Assert.Equal(1.2, wide.Height, 6);
                Assert.Equal(volume - wide.Width * 0.25 * ceiling.Thickness, ceiling.GetVolume(), 6);

                window.InvokeToolClickEvent("Undo");
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Equal(0.95, PropsOf(stair).StairWidth, 6);
                BaseHole hole = Assert.IsType<BaseHole>(stair.Aperture);
                Assert.Same(hole, Assert.Single(doc.FindBaseObjectsByType<BaseHole>(false)));
                Assert.Same(hole, Assert.Single(ceiling.Openings.Cast<object>()));
                Assert.Equal(0.95, hole.Height, 6);
                Assert.Equal(volume, ceiling.GetVolume(), 6);

                window.InvokeToolClickEvent("Redo");
                stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Equal(1.2, PropsOf(stair).StairWidth, 6);
                hole = Assert.IsType<BaseHole>(stair.Aperture);
                Assert.Same(hole, Assert.Single(ceiling.Openings.Cast<object>()));
                Assert.Equal(1.2, hole.Height, 6);
            });
        }

        /// <summary>Edit/Properties of a drawn stair: the dialog is as large as its largest page, and the Stair page
        /// shows each of its groups and fields, none cut off at the dialog's edge. (Under Mono the dialog kept its
        /// first size, 552 x 328: it sized its page container and read that size back after the dialog's layout had
        /// given the container its old size again.)</summary>
        [Fact]
        public void TheStairDialogShowsTheWholeStairPage()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                doc.SelectObject(Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false)), true);
                List<string> cut = new List<string>();
                ProgramWindow.Answering(form =>
                {
                    Control page = ProgramWindow.AllControls(form).OfType<BaseStairPropertiesPage>().Single();
                    System.Drawing.Rectangle shown = page.Parent.RectangleToScreen(page.Parent.ClientRectangle);
                    cut.AddRange(page.Controls.Cast<Control>().Where(c => c.Visible && !shown.Contains(page.RectangleToScreen(c.Bounds))).Select(c => c.Name));
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Empty(cut);
            });
        }

        /// <summary>A stair under a ceiling whose opening is switched off on its Aperture page (the check box clicked,
        /// OK): no ceiling hole is left, the ceiling is whole again; Undo gives the stair its opening back in the
        /// ceiling.</summary>
        [Fact]
        public void OpeningSwitchedOffOnTheAperturePageClosesTheCeiling()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                doc.ToolStack.Push(new CeilingToolRectangle(doc, CyApp.ActiveView.ActiveFoil, "Ceiling", null, Tool.ExclusiveMode.Exclusive), true);
                ProgramWindow.Point(-1, -2);
                ProgramWindow.Point(6, 3);
                doc.ToolStack.Pop(Tool.Result.Exit);
                BaseCeiling ceiling = Assert.Single(doc.FindBaseObjectsByType<BaseCeiling>(false));
                double whole = ceiling.GetVolume();
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                double cut = ceiling.GetVolume();

                doc.SelectObject(Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false)), true);
                ProgramWindow.Answering(form =>
                {
                    CyGUI.Base.CyPageDialog dialog = (CyGUI.Base.CyPageDialog)form;
                    CyGUI.Base.CyPageNode node = dialog.PageContainer.PageNodes.Cast<CyGUI.Base.CyPageNode>().First(n => n.DialogPage is StairAperturePage);
                    dialog.PageContainer.SelectedPageNode = node;
                    ProgramWindow.AllControls(node.DialogPage).OfType<CheckBox>().Single(c => c.Name == "chkStairAperture").Checked = false;
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.False(PropsOf(stair).StairAperture);
                Assert.Empty(doc.FindBaseObjectsByType<BaseHole>(false));
                Assert.Empty(ceiling.Openings);
                Assert.Equal(whole, ceiling.GetVolume(), 6);

                window.InvokeToolClickEvent("Undo");
                stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                BaseHole hole = Assert.IsType<BaseHole>(stair.Aperture);
                Assert.Same(hole, Assert.Single(ceiling.Openings.Cast<object>()));
                Assert.Equal(cut, ceiling.GetVolume(), 6);
            });
        }

        /// <summary>A polygonal stair drawn on (0,0), (4,0), (4,0) clicked twice, (4,3): the point clicked twice counts
        /// once, and the stair shows its label in the plan (its steps, rise and going, as the stair gives them). Its
        /// goings typed on its Stair page (Edit/Properties, OK) give the label the new steps; Undo gives the label back
        /// its first steps with the stair, and a second Undo takes the stair and its label away.</summary>
        [Fact]
        public void PolygonalStairShowsItsLabelThroughAnEditAndUndo()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                DrawStair(window, "StairConObjectHow2", 0, 0, 4, 0, 4, 0, 4, 3);
                doc.ToolStack.AbortAllTools();
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Equal(3, PropsOf(stair).InputPolygon.PointCount);
                BStairText label = Assert.Single(doc.FindBaseObjectsByType<BStairText>(false));
                Assert.Same(stair, label.Parent);
                string first = label.TextProps.Text;
                int steps = PropsOf(stair).StairSteps;
                Assert.Equal(stair.GetAutoText(0), first);
                Assert.StartsWith(steps + " x ", first);

                doc.SelectObject(stair, true);
                ProgramWindow.Answering(form =>
                {
                    CyGUI.Base.CyPageDialog dialog = (CyGUI.Base.CyPageDialog)form;
                    CyGUI.Base.CyPageNode node = dialog.PageContainer.PageNodes.Cast<CyGUI.Base.CyPageNode>().First(n => n.DialogPage is BaseStairPropertiesPage);
                    dialog.PageContainer.SelectedPageNode = node;
                    TextBox goings = ProgramWindow.AllControls(ProgramWindow.AllControls(node.DialogPage).First(c => c.Name == "numStepCount")).OfType<TextBox>().Single();
                    Focus(goings, "OnEnter");
                    goings.Text = steps.ToString();
                    Focus(goings, "OnLeave");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Equal(steps + 1, PropsOf(stair).StairSteps);
                Assert.StartsWith(steps + 1 + " x ", label.TextProps.Text);

                window.InvokeToolClickEvent("Undo");
                stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Same(stair, label.Parent);
                Assert.Same(label, stair.FindStairText());
                Assert.Equal(first, label.TextProps.Text);

                window.InvokeToolClickEvent("Undo");
                Assert.Empty(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Empty(doc.FindBaseObjectsByType<BStairText>(false));
            });
        }

        /// <summary>A stair whose label was deleted (clicked in the plan, Delete), written to a file, its views closed and
        /// the file read back by File/Open (the path typed in the open dialog, OK): the stair read back shows its label
        /// in the plan again, one label, made for it when the file was read.</summary>
        [Fact]
        public void StairReadFromAFileWithoutItsLabelShowsItsLabel()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                doc.SelectObject(Assert.Single(doc.FindBaseObjectsByType<BStairText>(false)), true);
                ((Control)CyApp.ActiveView).Focus();
                window.InvokeToolClickEvent("Delete");
                Assert.Empty(doc.FindBaseObjectsByType<BStairText>(false));

                IDocumentWriter writer = (IDocumentWriter)IOManager.IORegistry[CyFileType.Document].Writers[0];
                string file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "stair" + Guid.NewGuid().ToString("N")) + writer.SupportedFileTypes[0].DefaultExtension;
                Assert.True(writer.Write(doc, file, true));
                ProgramWindow.Answering(form => ProgramWindow.AllControls(form).OfType<Button>().OrderBy(b => b.Text.Replace("&", "") == "No" ? 0 : 1).First(),
                    () => { foreach (Form each in doc.Views.Cast<Form>().ToList()) each.Close(); });
                ProgramWindow.Answering(form =>
                {
                    if (!(form is CyOpenFileDialog))
                        return ProgramWindow.AllControls(form).OfType<Button>().First();
                    ProgramWindow.AllControls(form).Single(c => c.Name == "cboFile").Text = file;
                    return ProgramWindow.AllControls(form).OfType<Button>().Single(b => b.Name == "btnOk");
                }, () => window.InvokeToolClickEvent("Open"));
                Document back = CyApp.DocList.Cast<Document>().Single(d => d.DocumentFileName == file);

                BaseStair stair = Assert.Single(back.FindBaseObjectsByType<BaseStair>(false));
                BStairText label = Assert.Single(back.FindBaseObjectsByType<BStairText>(false));
                Assert.Same(stair, label.Parent);
                Assert.Same(stair.Foil, label.Foil);
                Assert.Equal(stair.GetAutoText(0), label.TextProps.Text);
            });
        }

        /// <summary>A stair copied (Edit/Copy) and pasted (Edit/Paste, its place clicked): the pasted stair comes with a
        /// label of its own, which belongs to it (the stair finds it as its label), while the first stair keeps its own.</summary>
        [Fact]
        public void PastedStairBringsItsOwnLabel()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                BStairText label = stair.FindStairText();

                doc.SelectObject(stair, true);
                ((Control)CyApp.ActiveView).Focus();
                window.InvokeToolClickEvent("Copy");
                window.InvokeToolClickEvent("Paste");
                ProgramWindow.Point(2, 3);

                BaseStair pasted = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false), s => s != stair);
                BStairText pastedLabel = Assert.Single(doc.FindBaseObjectsByType<BStairText>(false), t => t != label);
                Assert.Same(pasted, pastedLabel.Parent);
                Assert.Same(pastedLabel, pasted.FindStairText());
                Assert.Same(stair, label.Parent);
            });
        }

        /// <summary>A stair selected and deleted with the Delete tool takes its label out of the plan with it; Undo
        /// brings back the stair with its label, which still belongs to it.</summary>
        [Fact]
        public void DeletedStairTakesItsLabelWithIt()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                BStairText label = Assert.Single(doc.FindBaseObjectsByType<BStairText>(false));

                doc.SelectObject(stair, true);
                ((Control)CyApp.ActiveView).Focus();
                window.InvokeToolClickEvent("Delete");
                Assert.Empty(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Empty(doc.FindBaseObjectsByType<BStairText>(false));

                window.InvokeToolClickEvent("Undo");
                Assert.Same(stair, Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false)));
                Assert.Same(label, Assert.Single(doc.FindBaseObjectsByType<BStairText>(false)));
                Assert.Same(label, stair.FindStairText());
            });
        }

        /// <summary>A stair's storey set to 3 m on the storey's page: the stair's label shows the new rise. Undo gives
        /// back the storey of 2.8 m, and with it the stair's former rise, which its label shows again, the stair
        /// standing on the storey Undo put back.</summary>
        [Fact]
        public void StairLabelFollowsTheStoryHeightAndItsUndo()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                BStairText label = stair.FindStairText();
                string first = label.TextProps.Text;

                SetStoryHeight(window, stair.ParentStory, 3.0);
                Assert.Equal(3.0 / 15, PropsOf(stair).StepHeight, 6);
                Assert.Equal(stair.GetAutoText(0), label.TextProps.Text);
                Assert.NotEqual(first, label.TextProps.Text);

                ((Control)CyApp.ActiveView).Focus();
                window.InvokeToolClickEvent("Undo");
                BStory story = Assert.Single(doc.FindBaseObjectsByType<BStory>(false));
                Assert.Equal(2.8, story.Height, 6);
                stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Equal(2.8 / 15, PropsOf(stair).StepHeight, 6);
                Assert.Equal(2.8, PropsOf(stair).LevelEnd, 6);
                Assert.Same(story, stair.ParentStory);
                Assert.Same(label, stair.FindStairText());
                Assert.Equal(first, label.TextProps.Text);
            });
        }

        /// <summary>A straight stair (0,0)-(3.5,0) under a ceiling: the plan view draws its walking line and the edges of
        /// its 15 steps across its width as visible lines. (The stair's plan drawing marks its lines visible under a name
        /// that the view did not read, so the plan showed nothing of the stair.)</summary>
        [Fact]
        public void ThePlanViewDrawsTheStairsWalkingLineAndSteps()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                doc.ToolStack.Push(new CeilingToolRectangle(doc, CyApp.ActiveView.ActiveFoil, "Ceiling", null, Tool.ExclusiveMode.Exclusive), true);
                ProgramWindow.Point(-1, -2);
                ProgramWindow.Point(6, 3);
                doc.ToolStack.Pop(Tool.Result.Exit);
                DrawStair(window, "StairConObjectHow1", 0, 0, 3.5, 0);
                doc.ToolStack.AbortAllTools();
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));

                List<Line2> drawn = ((ViewMan2D)CyApp.ActiveView.ViewMap.ViewMan).ObjectV2DDictionary[stair].Cast<V2DObject>()
                    .OfType<V2DLine>().Where(l => l.Visible).Select(l => l.Line).ToList();
                Assert.Contains(drawn, l => l.p1.GetDistanceTo(new Vector2(0, 0)) < 1e-6 && l.p2.GetDistanceTo(new Vector2(3.5, 0)) < 1e-6);
                for (int step = 1; step < 15; step++)
                    Assert.Contains(drawn, l => Math.Abs(l.p1.x - step * 0.25) < 1e-6 && Math.Abs(l.p2.x - step * 0.25) < 1e-6 && Math.Abs(l.p2.y - l.p1.y) > 0.9);
            });
        }

        /// <summary>Stair by two points clicked in the plan, the second one double-clicked (press, release, press, double
        /// click, release): one stair of the two points; then the stair with landings, one point double-clicked: no stair,
        /// as Enter makes none. (The double click made a second stair of the one point it took, with its dialog.)</summary>
        [Fact]
        public void ADoubleClickEndsAStairAsEnterDoes()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                View2D view = (View2D)CyApp.ActiveView;
                Action<string, double[]> draw = (howTool, xy) =>
                {
                    window.InvokeToolClickEvent(ResourceHelper.GetGuid("StairConstruction").ToString());
                    window.InvokeToolClickEvent(ResourceHelper.GetGuid("StairConObject").ToString());
                    window.InvokeToolClickEvent(ResourceHelper.GetGuid(howTool).ToString());
                    System.Drawing.Point at = default(System.Drawing.Point);
                    for (int i = 0; i < xy.Length; i += 2)
                    {
                        at = ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(xy[i], xy[i + 1], 0));
                        ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, MouseButtons.None);
                        ProgramWindow.Click(view, at.X, at.Y);
                    }
                    ProgramWindow.Mouse(view, "MouseDown", at.X, at.Y);
                    typeof(Control).GetMethod("OnDoubleClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(view, new object[] { EventArgs.Empty });
                    ProgramWindow.Mouse(view, "MouseUp", at.X, at.Y);
                };
                Assert.Single(ProgramWindow.Answering("OK", () => draw("StairConObjectHow1", new[] { 0, 0, 3.5, 0 })));
                BaseStair stair = Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
                Assert.Equal(2, PropsOf(stair).InputPolygon.PointCount);

                Assert.Empty(ProgramWindow.Answering("OK", () => draw("StairConObjectHow3", new[] { 0, 3.0 })));
                Assert.Single(doc.FindBaseObjectsByType<BaseStair>(false));
            });
        }

        /// <summary>The straight stair's first point (0,0) taken, then the mouse moved to (3.5,0) in the plan: the stair
        /// previewed there and the cursor's hull, by which its outline snaps, spans the previewed steps from the first
        /// point to the mouse across the stair's width.</summary>
        [Fact]
        public void TheStairCursorsHullSpansThePreviewedStair()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocument(window);
                View2D view = (View2D)CyApp.ActiveView;
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("StairConstruction").ToString());
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("StairConObject").ToString());
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("StairConObjectHow1").ToString());
                ProgramWindow.Point(0, 0);
                System.Drawing.Point at = ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(3.5, 0, 0));
                ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, MouseButtons.None);
                Tool tool = doc.ToolStack.Peek();
                CyMath.Geo3D.Poly3 hull = (CyMath.Geo3D.Poly3)((CursorStair)tool.Cursor).GetCursorHull(tool.CurrentPoint, (ViewMapGeo)view.ViewMap);
                double width = ((BaseStairProperties)CyApp.BaseProps.FindBaseProperties(typeof(BaseStair), 0)).StairWidth;
                Assert.Equal(0, hull.Points.Min(p => p.x), 6);
                Assert.Equal(tool.CurrentPoint.x, hull.Points.Max(p => p.x), 6);
                Assert.Equal(width, hull.Points.Max(p => p.y) - hull.Points.Min(p => p.y), 6);
                doc.ToolStack.AbortAllTools();
            });
        }

        /// <summary>A field of a dialog page entered or left, as the window system raises it.</summary>
        static void Focus(Control control, string what) =>
            typeof(Control).GetMethod(what, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic, null, new[] { typeof(EventArgs) }, null)
                .Invoke(control, new object[] { EventArgs.Empty });
    }
}
