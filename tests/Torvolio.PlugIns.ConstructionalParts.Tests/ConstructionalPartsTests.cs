using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyGUI.Controls;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.ConstructionalParts.Tests
{
    /// <summary>Walls and a window of the constructional parts plug-in, drawn in the 2D view of a new document in
    /// the program's window.</summary>
    public partial class ConstructionalPartsTests
    {
        internal static View2D NewDocument(MDIParent window)
        {
            // The documents of the tests before are closed unsaved, as a user closes what is done: each open view
            // slows the later ones down.
            ProgramWindow.Answering(form => ProgramWindow.AllControls(form).OfType<Button>().OrderBy(b => b.Text.Replace("&", "") == "No" ? 0 : 1).First(),
                () => { foreach (Form each in window.MdiChildren) each.Close(); });
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            // The user draws building elements in a plan view of the new document (Window/New 2D view): its own
            // view is a thermal bridge detail.
            window.InvokeToolClickEvent("New2DView");
            System.Windows.Forms.Application.DoEvents();
            View2D view = (View2D)window.ActiveMdiChild;
            Assert.Same(view.Document, CyApp.ActiveDocument);
            return view;
        }

        /// <summary>Clicks a tool of the plug-in's category as the window hands the click on: to the handler of the
        /// "how" tool, with the id of the "what" tool it belongs to. (The window keeps the categories the plug-ins
        /// give it; it does not show this category's tools in its bars yet.)</summary>
        internal static void ClickPlugInTool(MDIParent window, View2D view, string what, string how)
        {
            Hashtable categories = (Hashtable)typeof(MDIParent).GetField("categoriesById", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(window);
            Guid howId = ResourceHelper.GetGuid(how);
            ToolsData howTool = categories.Values.OfType<CategoryToolsData>().SelectMany(c => All(c.CategoryTools)).First(t => t.ToolID == howId);
            howTool.ToolClickHandler(view, ResourceHelper.GetGuid(what));
        }

        static IEnumerable<ToolsData> All(ToolsDataList tools)
        {
            foreach (ToolsData tool in tools ?? new ToolsDataList())
            {
                yield return tool;
                foreach (ToolsData sub in All(tool.SubOrHowTools))
                    yield return sub;
            }
        }

        /// <summary>The mouse moved to a pixel of the view and clicked there.</summary>
        static void Click(View2D view, Point p)
        {
            ProgramWindow.Mouse(view, "MouseMove", p.X, p.Y, MouseButtons.None);
            ProgramWindow.Click(view, p.X, p.Y);
        }

        internal static List<T> Inserted<T>(View2D view)
        {
            return view.ActiveFoil.BaseObjectList.Cast<object>().OfType<T>().ToList();
        }

        static void AssertNear(Vector3 expected, Vector3 actual)
        {
            Assert.True(expected.GetDistanceTo(actual) < 1e-6, "expected " + expected + ", got " + actual);
        }

        /// <summary>"Point by point" (0,0), (6,0), (6,4): the two walls are joined at the corner, and not only in
        /// the plan. Each wall's solid fills its part of the outer corner (6 + t/2, -t/2), as its plan outline does.</summary>
        [Fact]
        public void WallsDrawnAsACornerFillTheCornerWithTheirSolids()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Point(6, 4);
                ProgramWindow.Key(view, System.Windows.Forms.Keys.Escape);
                List<BaseWall> walls = Inserted<BaseWall>(view);
                Assert.Equal(2, walls.Count);
                double half = walls[0].Thickness / 2;
                foreach (BaseWall wall in walls)
                {
                    Assert.Single(wall.intersectedWalls);
                    Torvolio.CyVisu.Public.IBounds box = wall.Solids.GetBounds();
                    Assert.Equal(6 + half, box.BoxMax.x, 6);
                    Assert.Equal(-half, box.BoxMin.y, 6);
                }
            });
        }

        /// <summary>"Two points" for an outer wall: a click starts the wall, a second click gives its direction and
        /// brings up the input of its length; the length typed there ends the wall.</summary>
        [Fact]
        public void TwoPointsWallToolMakesAWallFromItsPoints()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow2");
                Assert.IsType<Wall.WallTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Click(view, new Point(100, 200));
                List<string> asked = ProgramWindow.Answering(form =>
                {
                    NumericEditor length = ProgramWindow.AllControls(form).OfType<NumericEditor>().FirstOrDefault(c => c.Name == "numDistance");
                    if (length == null)
                        return null;
                    length.Value = 5.0;
                    return ProgramWindow.AllControls(form).OfType<Button>().Single(b => b.Name == "btnEnter");
                }, () => Click(view, new Point(300, 200)));
                Assert.Single(asked);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                // the typed length is measured from the start point (the second click gave only the direction)
                Assert.Equal(5.0, wall.Length, 6);
                Vector3 start = map.DCtoWC(new Point(100, 200));
                Assert.True(Math.Min(wall.CenterLine.p1.GetDistanceTo(start), wall.CenterLine.p2.GetDistanceTo(start)) < 0.5);
                Assert.IsType<Wall.WallTool>(CyApp.ActiveDocument.ToolStack.Peek());
            });
        }

        /// <summary>"Point by point": each point after the first ends a wall that starts where the last one
        /// ended; a window placed "free" by a click on the first wall is inserted into it.</summary>
        [Fact]
        public void MultiTwoPointsWallsGetAWindowPlacedFree()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Point(6, 4);
                List<BaseWall> walls = Inserted<BaseWall>(view);
                Assert.Equal(2, walls.Count);
                BaseWall first = walls.Single(w => Math.Abs(w.CenterLine.p1.y) < 1e-6 && Math.Abs(w.CenterLine.p2.y) < 1e-6);
                Assert.Equal(6.0, first.Length, 6);
                ProgramWindow.Key(view, System.Windows.Forms.Keys.Escape);

                // A plan view of the document (Window/New 2D view), zoomed out until the walls are in it, then a
                // click on the middle of the first wall.
                List<View2D> views = window.MdiChildren.OfType<View2D>().ToList();
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                view = window.MdiChildren.OfType<View2D>().Single(v => !views.Contains(v));
                map = (ViewMap2D)view.ViewMap;
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 4, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                Assert.True(view.ClientRectangle.Contains(map.WCtoDC(new Vector3(0, 0, 0))));
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                BaseOpening window1 = Assert.Single(first.Openings.Cast<BaseOpening>());
                Assert.IsType<BaseWindowConstruction>(window1);
            });
        }

        /// <summary>A window placed in a wall cuts its hole where it stands, through the wall. Selected and deleted with
        /// the Delete tool, the wall lets it go (it is no longer among the wall's openings, and the hole is closed); Undo
        /// puts it back into the wall once, with its hole. Deleting the wall then takes its window with it, and Undo
        /// brings the wall back with its window and the same hole.</summary>
        [Fact]
        public void ADeletedWindowLeavesItsWallAndADeletedWallTakesItsWindow()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                double whole = wall.GetVolume();
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseOpening opening = Assert.Single(wall.Openings.Cast<BaseOpening>());
                double cut = wall.GetVolume();
                Assert.Equal(whole - opening.Width * opening.Height * wall.Thickness, cut, 6);

                CyApp.ActiveDocument.SelectObject(opening, true);
                view.Focus();
                window.InvokeToolClickEvent("Delete");
                Assert.Empty(Inserted<BaseOpening>(view));
                Assert.Empty(wall.Openings);
                Assert.Equal(whole, wall.GetVolume(), 6);

                window.InvokeToolClickEvent("Undo");
                Assert.Same(opening, Assert.Single(wall.Openings.Cast<BaseOpening>()));
                Assert.Equal(cut, wall.GetVolume(), 6);

                CyApp.ActiveDocument.SelectObject(wall, true);
                window.InvokeToolClickEvent("Delete");
                Assert.Empty(Inserted<BaseWall>(view));
                Assert.Empty(Inserted<BaseOpening>(view));
                window.InvokeToolClickEvent("Undo");
                Assert.Same(wall, Assert.Single(Inserted<BaseWall>(view)));
                Assert.Same(opening, Assert.Single(wall.Openings.Cast<BaseOpening>()));
                Assert.Equal(cut, wall.GetVolume(), 6);
            });
        }

        /// <summary>Outer walls drawn "point by point" (0,0), (6,0), (6,4.5) meet at a corner. Deleting either of them
        /// leaves the other closed at the corner: it gets back its own end face there, one segment across its thickness
        /// (its end face was left empty).</summary>
        [Fact]
        public void ADeletedCornerWallLeavesTheOtherWallClosedAtTheCorner()
        {
            ProgramWindow.Run(window =>
            {
                foreach (bool deleteFirst in new[] { true, false })
                {
                    View2D view = NewDocument(window);
                    ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                    ProgramWindow.Point(0, 0);
                    ProgramWindow.Point(6, 0);
                    ProgramWindow.Point(6, 4.5);
                    ProgramWindow.Key(view, Keys.Escape);
                    BaseWall first = Inserted<BaseWall>(view).Single(w => w.CenterLine.p2.y == 0);
                    BaseWall second = Inserted<BaseWall>(view).Single(w => w != first);
                    BaseWall kept = deleteFirst ? second : first;
                    CyApp.ActiveDocument.SelectObject(deleteFirst ? first : second, true);
                    view.Focus();
                    window.InvokeToolClickEvent("Delete");
                    Assert.Same(kept, Assert.Single(Inserted<BaseWall>(view)));
                    // the corner is the second wall's beginning (end face 3) and the first wall's end (end face 1)
                    var face = Assert.Single(kept.WallSides[deleteFirst ? 3 : 1].Segments.Cast<Torvolio.CaltaRa.Elements.Wall.WallSegment>());
                    Assert.Equal(kept.Thickness, face.Length, 6);
                }
            });
        }

        /// <summary>A door placed "free" by a click on a wall cuts its hole through the wall, where it stands. Its dialog
        /// (Edit/Properties) lists its Top view and Section pages, the top view page's labels read Line properties and Fill
        /// properties (they read "Door rep top view", "Door rep section", "Top view line props" and "Top view fill props"), its
        /// edge lines, tabs, predefined presentations and section page say what they are (not "Outer edge line props", "Page
        /// side parts", "Predef default", "Open3D"), its section page's group of the angle is titled Opening, and its line
        /// distance, side part, offset and scale fields are lengths in m (they showed the unit "-").</summary>
        [Fact]
        public void ADoorPlacedInAWallCutsItsHole()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                double whole = wall.GetVolume();
                ClickPlugInTool(window, view, "DoorToolDefault", "DoorHowFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseDoor door = Assert.IsType<BaseDoor>(Assert.Single(wall.Openings.Cast<BaseOpening>()));
                Assert.True(door.Width > 0 && door.Height > 0, "door " + door.Width + " x " + door.Height);
                Assert.Equal(whole - door.Width * door.Height * wall.Thickness, wall.GetVolume(), 6);

                CyApp.ActiveDocument.SelectObject(door, true);
                List<string> texts = null;
                Assert.Single(ProgramWindow.Answering(form =>
                {
                    texts = PageTexts(form);
                    return ProgramWindow.AllControls(form).OfType<Button>().First(b => b.Text == "Cancel");
                }, () => window.InvokeToolClickEvent("EditProperties")));
                Assert.Equal(new[] { "Door properties", "Opening object", "Opening properties", "Top view", "Section", "Additional opening elements",
                    "Outer edge line", "Inner edge line", "Line properties", "Fill properties", "Line properties", "Open in 3D", "Opening" }, texts.Take(13));
                Assert.Equal(new[] { "Line position", "Show measurement", "Line in opening direction", "Default", "Symbol", "Side parts", "0, 1, 2, 3",
                    "Default, Sliding door, Folding door, None", "Lengths in m" }, texts.Skip(17));
            });
        }

        /// <summary>A door's "Change to window" (its context menu) whose window dialog is cancelled leaves the plan as it
        /// was: the door in its wall and the document, its hole cut as before, no undo step left open (the door was taken
        /// out before the dialog and was lost, the window stayed in the wall).</summary>
        [Fact]
        public void ADoorChangedToAWindowWithTheDialogCancelledStays()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickPlugInTool(window, view, "DoorToolDefault", "DoorHowFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseDoor door = Assert.IsType<BaseDoor>(Assert.Single(wall.Openings.Cast<BaseOpening>()));
                double cut = wall.GetVolume();
                List<object> plan = view.ActiveFoil.BaseObjectList.Cast<object>().ToList();

                var tasks = new Torvolio.CyCore.Collections.CustomTaskList();
                Assert.True(door.AddCustomTasks(tasks));
                CustomTask change = tasks.Cast<CustomTask>().Single(t => t.Text == "Change to window");
                // The change sets the door's size into the window defaults: they are given back for the tests after this one.
                WindowConstructionProperties defaults = (WindowConstructionProperties)CyApp.BaseProps
                    .FindBasePropertiesList(typeof(BaseWindowConstruction), 0).GetTypedObject(typeof(WindowConstructionProperties));
                double width = defaults.Width, height = defaults.Height;
                try { Assert.NotEmpty(ProgramWindow.Answering("Cancel", () => change.OnClick(door, EventArgs.Empty))); }
                finally { defaults.Width = width; defaults.Height = height; }
                Assert.True(new HashSet<object>(plan).SetEquals(view.ActiveFoil.BaseObjectList.Cast<object>()), "the plan's objects changed");
                Assert.Same(door, Assert.Single(Inserted<BaseOpening>(view)));
                Assert.Same(door, Assert.Single(wall.Openings.Cast<BaseOpening>()));
                Assert.Equal(cut, wall.GetVolume(), 6);
                Assert.Null(CyApp.ActiveDocument.DocUndoManager.CurrentEntry);
            });
        }

        /// <summary>The page titles of an opening's properties dialog, the labels of its top view and section pages and
        /// of their measurement group (with " cut" after a text too wide for its control, beside the box of a check box or
        /// option), the top view page's tabs, lists and the units of its lengths, and the tabs of its construction page.</summary>
        static List<string> PageTexts(Form form)
        {
            CyGUI.Base.CyPageDialog dialog = (CyGUI.Base.CyPageDialog)form;
            List<string> texts = Nodes(dialog.PageContainer.PageNodes).Select(n => n.Text).ToList();
            foreach (string page in new[] { "RepSectionPage", "RepTopViewPage" })
                dialog.PageContainer.SelectedPageNode = Nodes(dialog.PageContainer.PageNodes).Single(n => n.DialogPage.GetType().Name.EndsWith(page));
            List<Control> all = ProgramWindow.AllControls(form).ToList();
            texts.AddRange(new[] { "lblOuterEdgeLineProps", "lblInnerEdgeLineProps", "lblTopViewLineProps", "lblTopViewFillProps", "lblSectionLineProps", "chkOpen3D", "groupBox1",
                "grpTextProps", "grpLineProps", "chkRound05", "optIOutside", "lblLineRep", "chkShowMeasurement", "chkOpeningDir" }.SelectMany(n => all.Where(c => c.Name == n))
                .Select(c => c.Text + (TextRenderer.MeasureText(c.Text, c.Font).Width + (c is CheckBox || c is RadioButton ? 16 : 0) > c.Width ? " cut" : "")));
            texts.AddRange(all.OfType<TabControl>().Where(t => t.Parent.GetType().Name.EndsWith("RepTopViewPage")).SelectMany(t => t.TabPages.Cast<TabPage>()).Select(t => t.Text));
            texts.AddRange(all.OfType<ComboBox>().Where(c => c.Name == "cboPredefinedPresentation" || c.Name == "cboDecimalPlaces").Select(c => string.Join(", ", c.Items.Cast<object>())));
            texts.Add("Lengths in " + string.Join(", ", all.Where(c => new[] { "numLineDistance", "numSidePartLineDistance", "numSidePartJambWidth", "numOffsetX", "numOffsetY",
                "numScaleWidth", "numScaleDepth" }.Contains(c.Name)).Select(n => n.Controls.Find("lblUnit", true).Single().Text).Distinct()));
            texts.AddRange(all.OfType<TabPage>().Where(t => t.Parent.Parent is OpeningConstruction.ConstructionControl).Select(t => t.Text));
            return texts;
        }

        /// <summary>The Casements tab's shape, type and filling of the casement shown and its parameters button (" cut" after
        /// a text wider than its control); each type chosen in the type button's list shows on the button as the list names
        /// it (a type shown otherwise is added); the Elements and Parameters tabs' lists and type of the element and
        /// parameter shown, and the boxes of the parameters button's editor, opened for the casement shown.</summary>
        static List<string> CasementTexts(Form form)
        {
            List<Control> all = ProgramWindow.AllControls(form).ToList();
            Control[] casement = new[] { "lblCasementTypeValue", "typeEditor", "fillingEditor", "parameterEditor" }
                .Select(n => all.Single(c => c.Name == n)).Select(c => c is Label ? c : c.Controls[0]).ToArray();
            List<string> texts = casement.Select(c => c.Text + (TextRenderer.MeasureText(c.Text, c.Font).Width > c.Width ? " cut" : "")).ToList();
            Infragistics.Win.Misc.UltraDropDownButton type = (Infragistics.Win.Misc.UltraDropDownButton)casement[1];
            type.DropDown();
            Control list = ((Infragistics.Win.Misc.UltraPopupControlContainer)type.PopupItem).PopupControl;
            List<RadioButton> types = ProgramWindow.AllControls(list).Single(c => c.Name == "optType").Controls.OfType<RadioButton>().ToList();
            RadioButton chosen = types.Single(t => t.Checked);
            foreach (RadioButton option in types.Concat(new[] { chosen }))
            {
                option.PerformClick();
                string listed = option.Text + ", " + ProgramWindow.AllControls(list).OfType<RadioButton>().Single(h => h.Parent.Name == "optHinge" && h.Checked).Text + " hinged";
                if (type.Text != listed)
                    texts.Add(type.Text + " for " + listed);
            }
            type.CloseUp();
            texts.AddRange(new[] { "cboElements", "lblElementTypeValue", "cboParameter", "lblParameterTypeValue" }.Select(n => all.Single(c => c.Name == n).Text));
            Infragistics.Win.Misc.UltraDropDownButton parameters = (Infragistics.Win.Misc.UltraDropDownButton)casement[3];
            parameters.DropDown();
            texts.AddRange(ProgramWindow.AllControls(((Infragistics.Win.Misc.UltraPopupControlContainer)parameters.PopupItem).PopupControl)
                .Where(c => c.Visible).Select(c => c.Text + (c is CheckBox box && box.Checked ? " ticked" : "")));
            parameters.CloseUp();
            return texts;
        }

        /// <summary>The door tool places a door at each click on a wall and goes on until Escape, as the window tool does
        /// (a click beside the wall places nothing and the tool goes on too).</summary>
        [Fact]
        public void TheDoorToolPlacesADoorAtEachClick()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(8, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(8, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickPlugInTool(window, view, "DoorToolDefault", "DoorHowFree");
                Click(view, map.WCtoDC(new Vector3(4, 3, 0)));
                Click(view, map.WCtoDC(new Vector3(2, 0, 0)));
                Assert.IsType<Openings.DoorTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Click(view, map.WCtoDC(new Vector3(6, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                Assert.Equal(2, wall.Openings.Cast<BaseOpening>().OfType<BaseDoor>().Count());
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
            });
        }

        /// <summary>Edit/Properties of a window placed in a wall opens its dialog (its additional elements page shows the
        /// window in a preview, its construction page's button reads Delete material, not "Del material", its tabs Casements
        /// to Materials, not "Page casements" to "Page materials", its page list Top view and Section, not "Window rep top
        /// view" and "Window rep section page", its top view labels Line properties and Fill properties, its tabs and measurement
        /// group Default, Dimension text, Outside, not "Page default", "Text props", "I outside", and its decimal places 0 to 3,
        /// as many as the dimension shows, not "Decimal places 1" to "Decimal places 4", Show measurement whole, not cut to
        /// "Show", and Line in opening direction, not "Opening dir", its Casements tab the first casement's shape, type and
        /// filling, not "Casement type value" and "Drop down button", and a Parameters button, which opens the casement's
        /// parameters (it threw: the editor was given no casement), and its Elements and Parameters tabs empty, as the window
        /// has no element and no parameter, not "Element type value" and "Parameter type value"); a width of 1.5
        /// typed into it and OK widen the window and its hole in the wall. Undo gives the wall back the window as it was,
        /// with its hole of 1 x 1.</summary>
        [Fact]
        public void AWidthTypedInTheWindowsDialogWidensItsHoleAndUndoTakesItBack()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                double whole = wall.GetVolume();
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseOpening opening = Assert.Single(wall.Openings.Cast<BaseOpening>());
                double cut = wall.GetVolume();

                CyApp.ActiveDocument.SelectObject(opening, true);
                string delete = null;
                List<string> texts = null;
                List<string> answered = ProgramWindow.Answering(dialog =>
                {
                    delete = ProgramWindow.AllControls(dialog).Single(c => c.Name == "btnDelMaterial").Text;
                    // the user types the width into its box and clicks OK (the box loses the focus)
                    TextBoxBase width = ProgramWindow.AllControls(ProgramWindow.AllControls(dialog).OfType<NumericEditor>()
                        .Single(n => n.Name == "edtWidth")).OfType<TextBoxBase>().First();
                    width.Focus();
                    width.Text = "1.5";
                    Button ok = ProgramWindow.Confirm(dialog);
                    ok.Focus();
                    texts = PageTexts(dialog).Concat(CasementTexts(dialog)).ToList();
                    return ok;
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Single(answered);
                Assert.Equal("Delete material", delete);
                Assert.Equal(new[] { "Window construction properties", "Opening properties", "Top view", "Section", "Sill properties", "Additional opening elements",
                    "Outer edge line", "Inner edge line", "Line properties", "Fill properties", "Section line", "Dimension text", "Dimension line",
                    "Round last place to 0 or 5", "Outside", "Line position", "Show measurement", "Line in opening direction", "Default", "Symbol", "0, 1, 2, 3", "Lengths in m",
                    "Casements", "Elements", "Parameters", "Profiles", "Materials", "Rectangle", "Turn and tilt, Left hinged", "Filling: Solid", "Parameters",
                    "", "", "", "", "Is door", "Opens first", "Create frame ticked" }, texts);
                Assert.Equal(1.5, opening.Width, 6);
                Assert.Equal(whole - 1.5 * opening.Height * wall.Thickness, wall.GetVolume(), 6);

                window.InvokeToolClickEvent("Undo");
                BaseOpening back = Assert.Single(wall.Openings.Cast<BaseOpening>());
                Assert.Same(wall, back.Parent);
                Assert.Equal(1.0, back.Width, 6);
                Assert.Equal(cut, wall.GetVolume(), 6);
            });
        }

        /// <summary>Outside chosen as the line position of a window's dimension (Edit/Properties, Top view: Show measurement
        /// ticked, Use default text not) and OK: the window's dimension line stands Outside, the position its drawing reads
        /// (the choice was stored under a value of its own, which the drawing took for none of its positions).</summary>
        [Fact]
        public void OutsideChosenAsAWindowsDimensionLinePositionIsTheOneItsDrawingReads()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                BaseOpening opening = RoomWithAWindow(window, view, out _);
                CyApp.ActiveDocument.SelectObject(opening, true);
                Assert.Single(ProgramWindow.Answering(form =>
                {
                    CyGUI.Base.CyPageDialog dialog = (CyGUI.Base.CyPageDialog)form;
                    dialog.PageContainer.SelectedPageNode = Nodes(dialog.PageContainer.PageNodes).Single(n => n.DialogPage.GetType().Name == "WindowRepTopViewPage");
                    List<Control> all = ProgramWindow.AllControls(form).ToList();
                    ((CheckBox)all.Single(c => c.Name == "chkShowMeasurement")).Checked = true;
                    ((CheckBox)all.Single(c => c.Name == "chkUseDefaultText")).Checked = false;
                    ((RadioButton)all.Single(c => c.Name == "optIOutside")).PerformClick();
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties")));
                var props = (CaltaRa.Elements.Openings.OpeningRepresentationProperties)opening.Properties.GetTypedObject(typeof(CaltaRa.Elements.Openings.OpeningRepresentationProperties), true);
                Assert.Equal(CaltaRa.Elements.Openings.OpeningRepresentationProperties.MeasureLineRepresentation.Outside, props.MeasurelineRep);
            });
        }

        /// <summary>A window construction of two fields with a casement over each, saved by the writer the opening construction
        /// plug-in saves with (the first of its register) into the folder its save dialog opens in; a window placed in a wall,
        /// Edit/Properties: its construction page lists the saved file, and the file double-clicked there and OK give the
        /// window the two casements (the list showed no construction file and a choice loaded nothing).</summary>
        [Fact]
        public void AConstructionSavedByTheUserIsChosenOnTheWindowsConstructionPage()
        {
            string folder = null, file = null;
            bool made = false;
            try
            {
                ProgramWindow.Run(window =>
                {
                    IORegister register = IOManager.IORegistry[CaltaRa.AECManager.CustomOpeningConstructionFileTypeID];
                    folder = register.DefaultPaths[0].Path;
                    made = !Directory.Exists(folder);
                    Directory.CreateDirectory(folder);
                    file = Path.GetFullPath(Path.Combine(folder, "Two casements.con"));
                    Construction two = Construction.CreateDefaultConstruction();
                    two.Raster.FieldsX.Add(1.0);
                    CasementRectangle right = new CasementRectangle(two);
                    right.NodeLeftBottom.CopyValuesFrom(new RasterNode(two.Raster, 1, 0));
                    right.NodeRightTop.CopyValuesFrom(new RasterNode(two.Raster, 2, 1));
                    two.Casements.Add(right);
                    Assert.True(((IConstructionWriter)register.Writers[0]).Write(two, file));

                    View2D view = NewDocument(window);
                    BaseWindowConstruction opening = Assert.IsType<BaseWindowConstruction>(RoomWithAWindow(window, view, out _));
                    CyApp.ActiveDocument.SelectObject(opening, true);
                    List<string> listed = null;
                    Assert.Single(ProgramWindow.Answering(form =>
                    {
                        CatalogFileSelector chooser = ProgramWindow.AllControls(form).OfType<CatalogFileSelector>().Single(c => c.Name == "catalogFileSelector");
                        ProgramWindow.Key(chooser, Keys.F4);
                        CatalogCategoryListView list = ((CatalogFileSelectionControl)chooser.ControlContainer.Control).CategoryListView;
                        List<CatalogListViewItem> files = list.Items.OfType<CatalogListViewItem>().Where(i => !i.IsDir).ToList();
                        listed = files.Select(i => Path.GetFileName(i.FileName)).ToList();
                        files.ForEach(i => i.Selected = Path.GetFullPath(i.FileName) == file);
                        typeof(Control).GetMethod("OnDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, new object[] { EventArgs.Empty });
                        return ProgramWindow.Confirm(form);
                    }, () => window.InvokeToolClickEvent("EditProperties")));
                    Assert.Equal(new[] { "Two casements.con" }, listed);
                    Assert.Equal(new[] { "0 0 1 1", "1 0 2 1" }, opening.WindowProps.Construction.Casements.Cast<Casement>()
                        .Select(c => c.NodeLeftBottom.NodeX + " " + c.NodeLeftBottom.NodeY + " " + c.NodeRightTop.NodeX + " " + c.NodeRightTop.NodeY));
                });
            }
            finally
            {
                if (file != null)
                    File.Delete(file);
                if (made)
                    Directory.Delete(folder, true);
            }
        }

        /// <summary>"No sill" chosen on a window's sill page (Edit/Properties) and OK: the page draws its preview without
        /// the sill and the window's outside sill is none.</summary>
        [Fact]
        public void NoSillChosenOnTheWindowsSillPageLeavesTheWindowWithoutItsOutsideSill()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseOpening opening = Assert.Single(wall.Openings.Cast<BaseOpening>());
                CyApp.ActiveDocument.SelectObject(opening, true);
                Assert.Single(ProgramWindow.Answering(dialog =>
                {
                    // the user clicks the sill page in the dialog's list
                    var list = ProgramWindow.AllControls(dialog).OfType<Torvolio.CyGUI.Base.CyDialogList>().Single();
                    var nodes = (Torvolio.CyGUI.Base.CyPageNode[])list.GetType().GetMethod("GetOrderedPageNodes", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, null);
                    list.SelectedPageNode = nodes.First(n => n.Text.Contains("Sill"));
                    System.Windows.Forms.Application.DoEvents();
                    Control page = ProgramWindow.AllControls(dialog).Single(c => c.GetType().Name == "SillPropertiesPage");
                    var sillType = ProgramWindow.AllControls(page).OfType<Infragistics.Win.UltraWinEditors.UltraOptionSet>().Single(o => o.Name == "optSillType");
                    sillType.CheckedIndex = 0;
                    page.CreateGraphics().Dispose();
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent("EditProperties")));
                var sills = (CaltaRa.Elements.Openings.SillProperties)opening.GetType().GetProperty("SillProps").GetValue(opening);
                Assert.Equal(CaltaRa.Elements.Openings.SillType.None, sills.Outside.Type);
            });
        }

        /// <summary>A wall of 6 with a window placed at its middle, whose width is typed as 1.5 into its dialog (OK), and
        /// Undo of that change; the wall's volume with the hole of width 1 comes back in cut.</summary>
        static BaseWall WindowWidenedAndUndone(MDIParent window, View2D view, out double cut)
        {
            ViewMap2D map = (ViewMap2D)view.ViewMap;
            ClickPlugInTool(window, view, "WallOuter", "WallHow1");
            ProgramWindow.Point(0, 0);
            ProgramWindow.Point(6, 0);
            ProgramWindow.Key(view, Keys.Escape);
            BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
            for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                window.InvokeToolClickEvent("ZoomOut");
            ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
            Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
            ProgramWindow.Key(view, Keys.Escape);
            cut = wall.GetVolume();
            CyApp.ActiveDocument.SelectObject(Assert.Single(wall.Openings.Cast<BaseOpening>()), true);
            Assert.Single(ProgramWindow.Answering(dialog =>
            {
                TextBoxBase width = ProgramWindow.AllControls(ProgramWindow.AllControls(dialog).OfType<NumericEditor>()
                    .Single(n => n.Name == "edtWidth")).OfType<TextBoxBase>().First();
                width.Focus();
                width.Text = "1.5";
                Button ok = ProgramWindow.Confirm(dialog);
                ok.Focus();
                return ok;
            }, () => window.InvokeToolClickEvent("EditProperties")));
            window.InvokeToolClickEvent("Undo");
            return wall;
        }

        /// <summary>Redo of a window's width typed into its dialog and taken back with Undo: the window of width 1.5 is in
        /// its wall again (once, with its widened hole), and a second Undo gives back the one of width 1.</summary>
        [Fact]
        public void RedoOfAWindowsWidthPutsTheWideWindowBackIntoItsWall()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                double cut;
                BaseWall wall = WindowWidenedAndUndone(window, view, out cut);
                window.InvokeToolClickEvent("Redo");
                BaseOpening wide = Assert.Single(wall.Openings.Cast<BaseOpening>());
                Assert.Same(wide, Assert.Single(Inserted<BaseOpening>(view)));
                Assert.Same(wall, wide.Parent);
                Assert.Equal(1.5, wide.Width, 6);
                Assert.Equal(cut - 0.5 * wide.Height * wall.Thickness, wall.GetVolume(), 6);

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(1.0, Assert.Single(wall.Openings.Cast<BaseOpening>()).Width, 6);
                Assert.Equal(cut, wall.GetVolume(), 6);
            });
        }

        /// <summary>A window that Undo of its changed width gave back to its wall, selected and deleted, leaves the wall:
        /// the wall has no opening left and its hole is closed.</summary>
        [Fact]
        public void AWindowThatUndoGaveBackLeavesItsWallWhenDeleted()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                double cut;
                BaseWall wall = WindowWidenedAndUndone(window, view, out cut);
                BaseOpening back = Assert.Single(wall.Openings.Cast<BaseOpening>());
                double whole = cut + back.Width * back.Height * wall.Thickness;
                CyApp.ActiveDocument.SelectObject(back, true);
                view.Focus();
                window.InvokeToolClickEvent("Delete");
                Assert.Empty(Inserted<BaseOpening>(view));
                Assert.Empty(wall.Openings);
                Assert.Equal(whole, wall.GetVolume(), 6);
            });
        }

        /// <summary>The window tool: a click beside the wall places nothing and the tool goes on; a click on the wall places
        /// a window with its hole. Undo takes the window out of the wall and closes the hole (the wall stays); Redo puts it
        /// back into the wall with its hole.</summary>
        [Fact]
        public void UndoTakesAPlacedWindowOutOfItsWallAndRedoPutsItBack()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                double whole = wall.GetVolume();
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(3, 3, 0)));
                Assert.Empty(Inserted<BaseOpening>(view));
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseOpening opening = Assert.Single(wall.Openings.Cast<BaseOpening>());
                double cut = wall.GetVolume();
                Assert.True(cut < whole - 0.1, "cut " + cut + " of " + whole);

                window.InvokeToolClickEvent("Undo");
                Assert.Same(wall, Assert.Single(Inserted<BaseWall>(view)));
                Assert.Empty(Inserted<BaseOpening>(view));
                Assert.Empty(wall.Openings);
                Assert.Equal(whole, wall.GetVolume(), 6);

                window.InvokeToolClickEvent("Redo");
                Assert.Same(Assert.Single(Inserted<BaseOpening>(view)), Assert.Single(wall.Openings.Cast<BaseOpening>()));
                Assert.Equal(cut, wall.GetVolume(), 6);
            });
        }

        /// <summary>The part of a wall's solids in the box from min to max (the wall's material there).</summary>
        static double WallIn(BaseWall wall, Vector3 min, Vector3 max)
        {
            Torvolio.CySolid.Solid box = new Torvolio.CySolid.Solid();
            box.Box(max - min);
            box.Translate(min);
            return wall.Solids.Sum(s => (s * box).Volume());
        }

        /// <summary>A window selected alone and moved 2 m along its wall with the window's move command (reference point,
        /// target) stays at its height and takes its hole along: the wall is whole where the window stood and open where it
        /// stands now. Undo brings the window and its hole back.</summary>
        [Fact]
        public void AWindowMovedAlongItsWallTakesItsHoleAlong()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(2, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseOpening opening = Assert.Single(wall.Openings.Cast<BaseOpening>());
                Vector3 start = opening.Transformation.ExtractTranslate();
                double cut = wall.GetVolume();
                Vector3 half = new Vector3(0.4, 1, 0.4);
                Func<Vector3, double> material = at => WallIn(wall, at - half, at + half);
                Assert.Equal(0.0, material(start), 6);

                CyApp.ActiveDocument.SelectObject(opening, true);
                window.InvokeToolClickEvent("MoveSelectionPoint");
                ProgramWindow.Point(2, 0);
                ProgramWindow.Point(4, 0);
                AssertNear(start + new Vector3(2, 0, 0), opening.Transformation.ExtractTranslate());
                Assert.Same(opening, Assert.Single(wall.Openings.Cast<BaseOpening>()));
                Assert.Equal(cut, wall.GetVolume(), 6);
                Assert.Equal(0.0, material(start + new Vector3(2, 0, 0)), 6);
                Assert.Equal(0.8 * 0.8 * wall.Thickness, material(start), 6);

                window.InvokeToolClickEvent("Undo");
                AssertNear(start, opening.Transformation.ExtractTranslate());
                Assert.Equal(0.0, material(start), 6);
                Assert.Equal(cut, wall.GetVolume(), 6);
            });
        }

        /// <summary>The automatic roof (the roof plug-in's tool started by its button's handler): a click inside the closed
        /// outline of the story's walls puts a roof on that outline (a click beside them puts none).</summary>
        [Fact]
        public void TheAutomaticRoofCoversTheOutlineOfTheWalls()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(10, 0);
                ProgramWindow.Point(10, 8);
                ProgramWindow.Point(0, 8);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Key(view, Keys.Escape);
                Hashtable categories = (Hashtable)typeof(MDIParent).GetField("categoriesById", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(window);
                ToolsData auto = categories.Values.OfType<CategoryToolsData>().SelectMany(c => All(c.CategoryTools))
                    .First(t => t.ToolClickHandler != null && t.ToolClickHandler.Method.Name == "OnHowRoofAuto");
                auto.ToolClickHandler(view, auto.ToolID);
                // a click beside the walls finds no outline: no roof, the tool waits for another click
                Assert.Equal(CyCore.Tools.Tool.Result.Failed, ProgramWindow.Point(20, 20));
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => ProgramWindow.Point(5, 4));
                FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<FenviVan.MelvaTix.Elements.Roof.BaseRoofShape>(false));
                Assert.Equal(4, roof.RoofProps.RoofSections.Count);
            });
        }

        /// <summary>The document written as the code's writer writes it behind the demo check (Save refuses in the
        /// demo) to the file (its extension the writer's), its views closed and the file read back by File/Open
        /// (full path typed in the open dialog, OK); returns the document read.</summary>
        static Document ReadBack(MDIParent window, Document doc, string file)
        {
            IDocumentWriter writer = (IDocumentWriter)IOManager.IORegistry[CyFileType.Document].Writers[0];
            file += writer.SupportedFileTypes[0].DefaultExtension;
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
            return CyApp.DocList.Cast<Document>().Single(d => d.DocumentFileName == file);
        }

        /// <summary>A wall with a window, written, closed and read back by File/Open: the window is in its
        /// wall's openings again with its properties, and the wall's solid has its hole.</summary>
        [Fact]
        public void AWallWithAWindowIsReadBackFromItsFile()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                Document doc = view.Document;
                double cut = Assert.Single(Inserted<BaseWall>(view)).GetVolume();

                // a folder of its own: the open dialog lists the folder it shows
                string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
                try
                {
                    Document back = ReadBack(window, doc, Path.Combine(folder, "house"));
                    BaseWall wall = Assert.Single(back.FindBaseObjectsByType<BaseWall>(false));
                    BaseOpening opening = Assert.Single(wall.Openings.Cast<BaseOpening>());
                    Assert.Contains(opening, back.FindBaseObjectsByType<BaseOpening>(false));
                    Assert.NotNull(opening.OpeningProps);
                    Assert.Equal(cut, wall.GetVolume(), 6);
                }
                finally
                {
                    Directory.Delete(folder, true);
                }
            });
        }

        /// <summary>A window and a door in a wall, their shutter heights changed, written and read back, and the
        /// document read written and read back again: each keeps its one additional elements entry with its values.
        /// (The loading constructors of windows and doors add a default entry where they find none.)</summary>
        [Fact]
        public void AWindowAndADoorReadBackTwiceKeepTheirAdditionalElements()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(8, 0);
                ProgramWindow.Key(view, Keys.Escape);
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(8, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(2, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                ClickPlugInTool(window, view, "DoorToolDefault", "DoorHowFree");
                Click(view, map.WCtoDC(new Vector3(6, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                Document doc = view.Document;
                Assert.Equal(2, doc.FindBaseObjectsByType<BaseOpening>(false).Count);
                foreach (BaseOpening opening in doc.FindBaseObjectsByType<BaseOpening>(false))
                    opening.AdditionalElementsProps.Height = opening is BaseDoor ? 0.3 : 0.4;
                string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
                try
                {
                    foreach (string name in new[] { "first", "second" })
                    {
                        doc = ReadBack(window, doc, Path.Combine(folder, name));
                        foreach (BaseOpening opening in doc.FindBaseObjectsByType<BaseOpening>(false))
                        {
                            var props = Assert.Single(opening.Properties.Cast<object>().OfType<CaltaRa.Elements.Openings.AdditionalElementsProperties>());
                            Assert.Equal(opening is BaseDoor ? 0.3 : 0.4, props.Height);
                        }
                        Assert.Equal(2, doc.FindBaseObjectsByType<BaseOpening>(false).Count);
                    }
                }
                finally
                {
                    Directory.Delete(folder, true);
                }
            });
        }

        /// <summary>A window placed in a wall is selected by a click on it in the plan; a click on empty space selects
        /// nothing, a click on the wall away from the window selects the wall.</summary>
        [Fact]
        public void AClickOnAWindowInItsWallSelectsTheWindow()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseOpening opening = Assert.Single(wall.Openings.Cast<BaseOpening>());
                // the click is taken once it is known to be no double click
                Func<Vector3, IList> clickAt = at =>
                {
                    Click(view, map.WCtoDC(at));
                    ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                    return CyApp.ActiveDocument.SelectedObjects;
                };
                Assert.Same(opening, Assert.Single(clickAt(new Vector3(3, 0, 0)).Cast<object>()));
                Assert.Empty(clickAt(new Vector3(3, 3, 0)));
                Assert.Same(wall, Assert.Single(clickAt(new Vector3(1, 0, 0)).Cast<object>()));
            });
        }

        /// <summary>A window whose top view fill is set (a colour of its representation) shows that fill in the plan
        /// where it stands, while it is neither selected nor under the mouse.</summary>
        [Fact]
        public void AWindowsTopViewFillIsDrawnInThePlan()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseWindowConstruction opening = Assert.IsType<BaseWindowConstruction>(Assert.Single(wall.Openings.Cast<BaseOpening>()));
                Color fill = Color.FromArgb(12, 180, 90);
                opening.RepresentationProps.TopViewFillProps.FillStyle = Torvolio.CyGUI.Drawing.FillStyle.Solid;
                opening.RepresentationProps.TopViewFillProps.FillColor = fill;
                CyApp.ActiveDocument.ViewManRemove(opening);
                CyApp.ActiveDocument.ViewManInsert(opening);
                CyApp.ActiveDocument.SelectObjects(new SelectionList(), true);
                ProgramWindow.Mouse(view, "MouseMove", 1, 1, MouseButtons.None);
                int shown = 0;
                using (Bitmap plan = new Bitmap(view.ClientSize.Width, view.ClientSize.Height))
                {
                    using (Graphics graphics = Graphics.FromImage(plan))
                        map.DrawAll(graphics, view.ClientRectangle);
                    for (int x = 0; x < plan.Width; x++)
                        for (int y = 0; y < plan.Height; y++)
                            shown += plan.GetPixel(x, y).ToArgb() == fill.ToArgb() ? 1 : 0;
                }
                Assert.True(shown > 0);
            });
        }

        /// <summary>The railing tool (polyline) takes a railing's path along three points, its options panel up;
        /// ended by a double click, it inserts the railing of the dialog (its end object from the catalog) along
        /// them.</summary>
        [Fact]
        public void RailingToolInsertsARailingAlongThreePoints()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "ToolHandRail", "HandrailToolPolyLines");
                Assert.Equal("RailingToolPolygon", CyApp.ActiveDocument.ToolStack.Peek().GetType().Name);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                ProgramWindow.Point(4, 3);
                List<string> answered = ProgramWindow.Answering("OK", () => ((ViewMapGeo)view.ViewMap).OnDoubleClick(view, EventArgs.Empty));
                Assert.Single(answered);
                BaseRailing railing = Inserted<BaseRailing>(view).Single();
                Assert.Equal(2, railing.RailingProps.Path.Count);
                AssertNear(new Vector3(4, 3, 0), railing.RailingProps.InputPoly.Points[2]);
            });
        }

        /// <summary>The facade wall tool asks for the facade grid's field sizes at its first point; a field width of 2
        /// typed there and OK, then a wall of 6 and Escape twice: the facade wall stands in the plan with a facade grid of
        /// 2 wide fields and its rows and columns. Undo takes the grid away with its rows and columns and keeps the
        /// wall.</summary>
        [Fact]
        public void TheFacadeWallToolBuildsAGridOfTheTypedFieldWidthAndUndoTakesItAway()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallFacade", "WallHow1");
                List<string> asked = ProgramWindow.Answering(dialog =>
                {
                    TextBoxBase width = ProgramWindow.AllControls(ProgramWindow.AllControls(dialog).OfType<NumericEditor>()
                        .Single(n => n.Name == "numElementWidth")).OfType<TextBoxBase>().First();
                    width.Focus();
                    width.Text = "2";
                    Button ok = ProgramWindow.Confirm(dialog);
                    ok.Focus();
                    return ok;
                }, () => ProgramWindow.Point(0, 0));
                Assert.Single(asked);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                FacadeWall wall = Assert.Single(Inserted<FacadeWall>(view));
                Assert.Equal(6.0, wall.Length, 6);
                BaseGridElement grid = Assert.Single(Inserted<BaseGridElement>(view));
                Assert.Equal(2.0, ((Torvolio.CaltaRa.Elements.Grids.BaseGridProperties)grid.Props).ElementWidth, 6);
                Assert.NotEmpty(Inserted<BaseGridRowElement>(view));
                Assert.NotEmpty(Inserted<BaseGridColumnElement>(view));

                window.InvokeToolClickEvent("Undo");
                Assert.Empty(Inserted<BaseGridElement>(view));
                Assert.Empty(Inserted<BaseGridRowElement>(view));
                Assert.Empty(Inserted<BaseGridColumnElement>(view));
                Assert.Same(wall, Assert.Single(Inserted<FacadeWall>(view)));
            });
        }

        /// <summary>The facade wall has its button among the wall tool's kinds in the window (Constructional parts,
        /// Wall, Facade wall); clicked, and "Point by point" after it, it draws a facade wall with its grid. An
        /// Escape after the first point of a second wall ends that chain and keeps the tool.</summary>
        [Fact]
        public void TheFacadeWallIsClickedUnderTheWallToolAndDrawsAFacadeWall()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("ConstructionalParts").ToString());
                PopupMenuTool walls = (PopupMenuTool)toolbars.Toolbars["What"].Tools[ResourceHelper.GetGuid("WallTool").ToString()];
                ToolBase facade = walls.Tools.Cast<ToolBase>().Single(t => t.Key == ResourceHelper.GetGuid("WallFacade").ToString());
                Assert.Equal("Facade wall", facade.SharedProps.Caption);
                window.InvokeToolClickEvent(facade.Key);
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("WallHow1").ToString());
                Assert.IsType<Wall.FacadeWallTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Assert.Single(ProgramWindow.Answering(dialog => ProgramWindow.Confirm(dialog), () => ProgramWindow.Point(0, 0)));
                ProgramWindow.Point(4, 0);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.IsType<Wall.FacadeWallTool>(CyApp.ActiveDocument.ToolStack.Peek());
                ProgramWindow.Key(view, Keys.Escape);
                FacadeWall wall = Assert.Single(Inserted<FacadeWall>(view));
                Assert.Equal(4.0, wall.Length, 6);
                Assert.Equal(wall.GridGuid, Assert.Single(Inserted<BaseGridElement>(view)).ObjectGuid);
            });
        }

        /// <summary>A facade wall whose second point is clicked on its first is a wall of no length, which has no face
        /// for a grid: the chain goes on from there to a wall of 6, and when the tool ends only that wall gets a
        /// grid.</summary>
        [Fact]
        public void AFacadeWallOfNoLengthGetsNoGridAndTheNextOneDoes()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallFacade", "WallHow1");
                Assert.Single(ProgramWindow.Answering(dialog => ProgramWindow.Confirm(dialog), () => ProgramWindow.Point(0, 0)));
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
                List<FacadeWall> walls = Inserted<FacadeWall>(view);
                Assert.Equal(2, walls.Count);
                FacadeWall none = walls.Single(w => w.Length < 1e-6), six = walls.Single(w => w != none);
                BaseGridElement grid = Assert.Single(Inserted<BaseGridElement>(view));
                Assert.Equal(six.GridGuid, grid.ObjectGuid);
                Assert.Equal(Guid.Empty, none.GridGuid);
            });
        }

        /// <summary>A facade wall of 6 with a grid of 2 wide fields; a field width of 1 typed into the wall's own dialog
        /// (OK) builds its grid anew with 6 columns. Undo gives back the grid of 2 wide fields and the wall stays linked
        /// to it.</summary>
        [Fact]
        public void TheFacadeWallsDialogBuildsItsGridAnewWithTheTypedFieldWidth()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                Func<Form, Button> typeWidth(string text) => dialog =>
                {
                    TextBoxBase width = ProgramWindow.AllControls(ProgramWindow.AllControls(dialog).OfType<NumericEditor>()
                        .Single(n => n.Name == "numElementWidth")).OfType<TextBoxBase>().First();
                    width.Focus();
                    width.Text = text;
                    Button ok = ProgramWindow.Confirm(dialog);
                    ok.Focus();
                    return ok;
                };
                ClickPlugInTool(window, view, "WallFacade", "WallHow1");
                ProgramWindow.Answering(typeWidth("2"), () => ProgramWindow.Point(0, 0));
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                FacadeWall wall = Assert.Single(Inserted<FacadeWall>(view));
                BaseGridElement grid = Assert.Single(Inserted<BaseGridElement>(view));
                Assert.Equal(4, grid.Columns.Count);

                CyApp.ActiveDocument.SelectObject(wall, true);
                Assert.Single(ProgramWindow.Answering(typeWidth("1"), () => window.InvokeToolClickEvent("EditProperties")));
                Assert.Equal(1.0, ((Torvolio.CaltaRa.Elements.Grids.BaseGridProperties)grid.Props).ElementWidth, 6);
                Assert.Equal(6, grid.Columns.Count);
                Assert.Equal(6, Inserted<BaseGridColumnElement>(view).Count);

                window.InvokeToolClickEvent("Undo");
                grid = Assert.Single(Inserted<BaseGridElement>(view));
                Assert.Equal(2.0, ((Torvolio.CaltaRa.Elements.Grids.BaseGridProperties)grid.Props).ElementWidth, 6);
                Assert.Equal(4, grid.Columns.Count);
                Assert.Equal(grid.ObjectGuid, Assert.Single(Inserted<FacadeWall>(view)).GridGuid);
            });
        }

        /// <summary>A wall clicked in the plan is selected and brings up the window's edit tab with the buttons of
        /// what a wall allows (moving, rotating, mirroring); it refuses stretching alone.</summary>
        [Fact]
        public void ASelectedWallGetsTheEditButtons()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                Vector3 start = map.DCtoWC(new Point(100, 200)), end = map.DCtoWC(new Point(300, 200));
                ProgramWindow.Point(start.x, start.y);
                ProgramWindow.Point(end.x, end.y);
                // the first Escape ends the chain of walls, the second the wall tool
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                Assert.False(wall.IsMutableBy(Modifications.Stretch));
                // the click is taken once it is known to be no double click
                Click(view, new Point(200, 200));
                ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                Assert.Same(wall, Assert.Single(CyApp.ActiveDocument.SelectedObjects.Cast<object>()));
                UltraToolbarsManager bars = (UltraToolbarsManager)typeof(MDIParent).GetField("toolbarsManager", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(window);
                Assert.True(bars.Ribbon.Tabs["RibbonEditSelection"].Visible);
                Assert.True(bars.Tools["MoveSelection"].SharedProps.Enabled);
                Assert.True(bars.Tools["RotateSelectionZAxis"].SharedProps.Enabled);
                Assert.True(bars.Tools["MirrorAxis"].SharedProps.Enabled);
            });
        }

        /// <summary>"Copy current story" of the building category: its dialog takes the new story's level, a click in the
        /// plan places the story's outline centre there; a new building gets a story at that level with copies of the
        /// walls, moved from the drawn ones by the click's offset.</summary>
        [Fact]
        public void CopyStoryCopiesTheWallsToANewStoryAtTheChosenLevel()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                foreach (Vector3 corner in new[] { new Vector3(0, 0, 0), new Vector3(6, 0, 0), new Vector3(6, 4, 0), new Vector3(0, 4, 0), new Vector3(0, 0, 0) })
                    ProgramWindow.Point(corner.x, corner.y);
                ProgramWindow.Key(view, Keys.Escape);
                Torvolio.CaltaRa.Model.BEnvironment env = Torvolio.CaltaRa.AECManager.GetEnvironment(CyApp.ActiveDocument);
                Torvolio.CaltaRa.Model.BStory source = env.CurrentBuilding.CurrentStory;
                Func<Torvolio.CaltaRa.Model.BStory, List<BaseWall>> walls = story => story.Foils.BaseObjectList.Cast<BFoil>()
                    .SelectMany(f => f.BaseObjectList.Cast<object>().OfType<BaseWall>()).ToList();
                // the outline of the walls is the story's contour; its centre is the tool's reference point
                Vector3 centre = new Vector3(source.GetOutlineContour().GetCenter());

                // the building category chosen in the modification toolbar's category menu, then its tool
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Edit building")).Checked = true;
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    NumericEditor level = ProgramWindow.AllControls(form).OfType<NumericEditor>().FirstOrDefault(c => c.Name == "numNewLevel");
                    if (level == null)
                        return null;
                    level.Value = 3.0;
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("CopyStory").ToString()));
                Assert.Single(answered);
                ProgramWindow.Point(3, 12);

                Assert.Equal(2, env.Buildings.Count);
                Torvolio.CaltaRa.Model.BStory copy = Assert.Single(env.CurrentBuilding.Stories.Cast<Torvolio.CaltaRa.Model.BStory>());
                Assert.Equal(3.0, copy.Level, 6);
                Vector3 offset = new Vector3(3 - centre.x, 12 - centre.y, 3);
                List<BaseWall> drawn = walls(source), copies = walls(copy);
                Assert.Equal(4, copies.Count);
                for (int i = 0; i < 4; i++)
                {
                    AssertNear(drawn[i].CenterLine.p1 + offset, copies[i].CenterLine.p1);
                    AssertNear(drawn[i].CenterLine.p2 + offset, copies[i].CenterLine.p2);
                }
            });
        }

        /// <summary>"Copy building" of the building category: after its dialog, a click in the plan places the building's
        /// outline centre there; a new building gets a copy of each drawn wall (the objects that the story copy's filter
        /// takes), moved by the click's offset.</summary>
        [Fact]
        public void CopyBuildingCopiesTheWallsToANewBuilding()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                foreach (Vector3 corner in new[] { new Vector3(0, 0, 0), new Vector3(6, 0, 0), new Vector3(6, 4, 0), new Vector3(0, 4, 0), new Vector3(0, 0, 0) })
                    ProgramWindow.Point(corner.x, corner.y);
                ProgramWindow.Key(view, Keys.Escape);
                Torvolio.CaltaRa.Model.BEnvironment env = Torvolio.CaltaRa.AECManager.GetEnvironment(CyApp.ActiveDocument);
                List<BaseWall> drawn = Inserted<BaseWall>(view);
                Vector3 centre = new Vector3(env.CurrentBuilding.CurrentStory.GetOutlineContour().GetCenter());

                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Edit building")).Checked = true;
                Assert.Single(ProgramWindow.Answering(form => ProgramWindow.Confirm(form),
                    () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("EditBuildingHow6").ToString())));
                Building.CopyBuildingTool tool = Assert.IsType<Building.CopyBuildingTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Click(view, ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(10, 20, 0)));

                Assert.Equal(2, env.Buildings.Count);
                List<BaseWall> copies = env.CurrentBuilding.Stories.Cast<Torvolio.CaltaRa.Model.BStory>()
                    .SelectMany(story => story.Foils.BaseObjectList.Cast<BFoil>()).SelectMany(f => f.BaseObjectList.Cast<object>().OfType<BaseWall>()).ToList();
                Assert.Equal(4, drawn.Count);
                Assert.Equal(drawn.Count, copies.Count);
                Assert.True(tool.Translation.GetDistanceTo(new Vector3(10 - centre.x, 20 - centre.y, 0)) < 0.5, "moved by " + tool.Translation);
                for (int i = 0; i < drawn.Count; i++)
                    AssertNear(drawn[i].CenterLine.p1 + tool.Translation, copies[i].CenterLine.p1);
            });
        }

        /// <summary>"Copy building" of a building with nothing drawn in it: there is no outline to take a centre from,
        /// so the tool asks for a reference point; a click sets it, the next click makes the new building. (The tool
        /// threw as it started.)</summary>
        [Fact]
        public void CopyBuildingOfAnEmptyBuildingAsksForAReferencePoint()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                Torvolio.CaltaRa.Model.BEnvironment env = Torvolio.CaltaRa.AECManager.GetEnvironment(CyApp.ActiveDocument);

                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Edit building")).Checked = true;
                Assert.Single(ProgramWindow.Answering(form => ProgramWindow.Confirm(form),
                    () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("EditBuildingHow6").ToString())));
                Building.CopyBuildingTool tool = Assert.IsType<Building.CopyBuildingTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Assert.Null(tool.StartPoint);

                Click(view, ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(2, 3, 0)));
                Assert.NotNull(tool.StartPoint);
                Assert.Equal(1, env.Buildings.Count);
                Click(view, ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(10, 20, 0)));
                Assert.Equal(2, env.Buildings.Count);
            });
        }

        /// <summary>A room of four outer walls ("Point by point"), and a room-dividing wall drawn across it with its
        /// own tool ("Two points") from the middle of one long wall to the middle of the other: the story then holds
        /// two rooms, each with half the room's floor area, its own text in the plan and its own floor slab.</summary>
        [Fact]
        public void ADivideRoomWallDrawnAcrossARoomSplitsItIntoTwoRooms()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                foreach (Vector3 corner in new[] { new Vector3(0, 0, 0), new Vector3(6, 0, 0), new Vector3(6, 4, 0), new Vector3(0, 4, 0), new Vector3(0, 0, 0) })
                    ProgramWindow.Point(corner.x, corner.y);
                ProgramWindow.Key(view, Keys.Escape);
                Torvolio.CaltaRa.Model.BStory story = Torvolio.CaltaRa.AECManager.GetStoryFromFoil(CyApp.ActiveDocument, view.ActiveFoil);
                double area = Assert.Single(story.Rooms.Cast<Torvolio.CaltaRa.Model.BRoom>()).GetArea(Torvolio.CaltaRa.Model.BRoom.AreaType.FloorArea);

                ClickPlugInTool(window, view, "WallDivideRoom", "WallHow2");
                ProgramWindow.Point(3, 0);
                ProgramWindow.Point(3, 4);
                ProgramWindow.Key(view, Keys.Escape);

                Assert.Single(Inserted<DivideRoomWall>(view));
                List<Torvolio.CaltaRa.Model.BRoom> rooms = story.Rooms.Cast<Torvolio.CaltaRa.Model.BRoom>().ToList();
                Assert.Equal(2, rooms.Count);
                Assert.All(rooms, room =>
                {
                    Assert.Equal(area / 2, room.GetArea(Torvolio.CaltaRa.Model.BRoom.AreaType.FloorArea), 3);
                    Assert.Equal(room.Props.ObjectName, room.FindChildText().TextProps.Text);
                    Assert.Same(room, Inserted<BaseFloor>(view).Single(floor => floor.Room == room).Room);
                });
                Assert.NotEqual(rooms[0].Props.ObjectName, rooms[1].Props.ObjectName);
            });
        }

        /// <summary>A room-dividing wall drawn across a 6 x 4 room and taken back with Undo: the story holds the one
        /// room again, and the plan its one text, the room's (the texts of the two rooms undone go with them).</summary>
        [Fact]
        public void UndoOfADivideRoomWallLeavesTheRoomWithItsOneText()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                foreach (Vector3 corner in new[] { new Vector3(0, 0, 0), new Vector3(6, 0, 0), new Vector3(6, 4, 0), new Vector3(0, 4, 0), new Vector3(0, 0, 0) })
                    ProgramWindow.Point(corner.x, corner.y);
                ProgramWindow.Key(view, Keys.Escape);
                ClickPlugInTool(window, view, "WallDivideRoom", "WallHow2");
                ProgramWindow.Point(3, 0);
                ProgramWindow.Point(3, 4);
                ProgramWindow.Key(view, Keys.Escape);
                Torvolio.CaltaRa.Model.BStory story = Torvolio.CaltaRa.AECManager.GetStoryFromFoil(CyApp.ActiveDocument, view.ActiveFoil);
                Assert.Equal(2, story.Rooms.Count);

                window.InvokeToolClickEvent("Undo");
                Torvolio.CaltaRa.Model.BRoom room = Assert.Single(story.Rooms.Cast<Torvolio.CaltaRa.Model.BRoom>());
                Assert.Same(room, Assert.Single(Inserted<Torvolio.CaltaRa.Model.BRoomText>(view)).Parent);
            });
        }

        /// <summary>The room-dividing wall across a 6 x 4 room, selected and moved 1 to the left with the window's move
        /// command: the two rooms are built again at its new place, the left one smaller and the right one larger by
        /// the strip it moved over, each text in the middle of its room.</summary>
        [Fact]
        public void MovingADivideRoomWallResizesItsTwoRooms()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                foreach (Vector3 corner in new[] { new Vector3(0, 0, 0), new Vector3(6, 0, 0), new Vector3(6, 4, 0), new Vector3(0, 4, 0), new Vector3(0, 0, 0) })
                    ProgramWindow.Point(corner.x, corner.y);
                ProgramWindow.Key(view, Keys.Escape);
                ClickPlugInTool(window, view, "WallDivideRoom", "WallHow2");
                ProgramWindow.Point(3, 0);
                ProgramWindow.Point(3, 4);
                ProgramWindow.Key(view, Keys.Escape);
                Torvolio.CaltaRa.Model.BStory story = Torvolio.CaltaRa.AECManager.GetStoryFromFoil(CyApp.ActiveDocument, view.ActiveFoil);
                double half = story.Rooms[0].GetArea(Torvolio.CaltaRa.Model.BRoom.AreaType.FloorArea);

                DivideRoomWall divider = Assert.Single(Inserted<DivideRoomWall>(view));
                CyApp.ActiveDocument.SelectObject(divider, true);
                window.InvokeToolClickEvent("MoveSelectionPoint");
                ProgramWindow.Point(3, 2);
                ProgramWindow.Point(2, 2);

                AssertNear(new Vector3(2, 0, 0), divider.CenterLine.p1);
                List<Torvolio.CaltaRa.Model.BRoom> rooms = story.Rooms.Cast<Torvolio.CaltaRa.Model.BRoom>()
                    .OrderBy(room => room.Contour.Points.Cast<Vector2>().Min(p => p.x)).ToList();
                Assert.Equal(2, rooms.Count);
                double strip = half / (3 - 0.5 * Inserted<BaseWall>(view).First().Thickness);
                Assert.Equal(half - strip, rooms[0].GetArea(Torvolio.CaltaRa.Model.BRoom.AreaType.FloorArea), 3);
                Assert.Equal(half + strip, rooms[1].GetArea(Torvolio.CaltaRa.Model.BRoom.AreaType.FloorArea), 3);
                Assert.Equal(1.0 + 0.25 * Inserted<BaseWall>(view).First().Thickness, rooms[0].FindChildText().Transformation.ExtractTranslate().x, 3);
            });
        }

        /// <summary>Four walls of a room and a window placed "free" by a click on the first wall; that wall and its window.</summary>
        static BaseOpening RoomWithAWindow(MDIParent window, View2D view, out BaseWall wall)
        {
            ClickPlugInTool(window, view, "WallOuter", "WallHow1");
            foreach (Vector3 corner in new[] { new Vector3(0, 0, 0), new Vector3(6, 0, 0), new Vector3(6, 4, 0), new Vector3(0, 4, 0), new Vector3(0, 0, 0) })
                ProgramWindow.Point(corner.x, corner.y);
            ProgramWindow.Key(view, Keys.Escape);
            ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
            Click(view, ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(3, 0, 0)));
            ProgramWindow.Key(view, Keys.Escape);
            wall = Inserted<BaseWall>(view).Single(w => Math.Abs(w.CenterLine.p1.y) < 1e-6 && Math.Abs(w.CenterLine.p2.y) < 1e-6);
            return Assert.Single(wall.Openings.Cast<BaseOpening>());
        }

        /// <summary>"Move building" of the building category: a reference point and a target point move the building's
        /// walls by their offset, and a window along with its wall: the filter leaves the window to its wall (its
        /// mutation parent), and the window follows its wall's move.</summary>
        [Fact]
        public void MoveBuildingTakesAWindowAlongWithItsWall()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                BaseWall wall;
                BaseOpening opening = RoomWithAWindow(window, view, out wall);
                List<BaseWall> walls = Inserted<BaseWall>(view);
                List<Vector3> starts = walls.Select(w => new Vector3(w.CenterLine.p1)).ToList();
                Vector3 wallStart = new Vector3(wall.CenterLine.p1), windowStart = opening.Transformation.ExtractTranslate();

                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Edit building")).Checked = true;
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("EditBuildingHow3").ToString());
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                Click(view, map.WCtoDC(new Vector3(0, 0, 0)));
                Click(view, map.WCtoDC(new Vector3(10, 20, 0)));

                Vector3 offset = wall.CenterLine.p1 - wallStart;
                Assert.True(offset.GetDistanceTo(new Vector3(10, 20, 0)) < 0.5, "moved by " + offset);
                Assert.Equal(4, walls.Count);
                for (int i = 0; i < walls.Count; i++)
                    AssertNear(starts[i] + offset, walls[i].CenterLine.p1);
                AssertNear(windowStart + offset, opening.Transformation.ExtractTranslate());
            });
        }

        /// <summary>"Extend building": a rectangle round the end of a wall, then a reference point confirmed where it
        /// stands, without a mouse move in between: the wall keeps its end (it was moved by the reference point's
        /// coordinates).</summary>
        [Fact]
        public void ExtendBuildingConfirmedAtItsReferencePointMovesNothing()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                Vector3 start = new Vector3(wall.CenterLine.p1), end = new Vector3(wall.CenterLine.p2);

                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Edit building")).Checked = true;
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("EditBuildingHow7").ToString());
                Assert.IsType<Building.ExtendBuildingTool>(CyApp.ActiveDocument.ToolStack.Peek());
                foreach (Vector3 p in new[] { new Vector3(5, -1, 0), new Vector3(7, -1, 0), new Vector3(7, 1, 0), new Vector3(3, 2, 0), new Vector3(3, 2, 0) })
                    ProgramWindow.Point(p.x, p.y);

                AssertNear(start, wall.CenterLine.p1);
                AssertNear(end, wall.CenterLine.p2);
            });
        }

        /// <summary>One wall of a room, clicked and moved with the window's move command (reference point, target), is
        /// joined to its neighbours again and takes its window along.</summary>
        [Fact]
        public void AWallMovedWithTheMoveCommandTakesItsWindowAlong()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                BaseWall wall;
                BaseOpening opening = RoomWithAWindow(window, view, out wall);
                Vector3 windowStart = opening.Transformation.ExtractTranslate();
                Click(view, ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(1, 0, 0)));
                ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                Assert.Same(wall, Assert.Single(CyApp.ActiveDocument.SelectedObjects.Cast<object>()));

                window.InvokeToolClickEvent("MoveSelectionPoint");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0, -2);

                AssertNear(new Vector3(0, -2, 0), wall.CenterLine.p1);
                AssertNear(windowStart + new Vector3(0, -2, 0), opening.Transformation.ExtractTranslate());
            });
        }

        /// <summary>One wall of a room, clicked and rotated with the window's rotate command about the z axis (centre,
        /// a point giving the angle), takes its window along, turned with it.</summary>
        [Fact]
        public void AWallRotatedWithTheRotateCommandTakesItsWindowAlong()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                BaseWall wall;
                BaseOpening opening = RoomWithAWindow(window, view, out wall);
                Vector3 windowStart = opening.Transformation.ExtractTranslate();
                Click(view, ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(1, 0, 0)));
                ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                Assert.Same(wall, Assert.Single(CyApp.ActiveDocument.SelectedObjects.Cast<object>()));

                window.InvokeToolClickEvent("RotateSelectionZAxis");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0, -5);

                AssertNear(new Vector3(0, -6, 0), wall.CenterLine.p2);
                AssertNear(new Vector3(0, -3, windowStart.z), opening.Transformation.ExtractTranslate());
                AssertNear(new Vector3(1, 0, 0), opening.RefNormal);
            });
        }

        /// <summary>A wall, its window and the window of another wall, selected and moved with the window's move
        /// command: the wall's window moves once, with its wall; Undo gives each object back its own move.</summary>
        [Fact]
        public void AWallAndItsWindowMovedTogetherMoveOnceAndComeBackWithUndo()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                BaseWall wall;
                BaseOpening opening = RoomWithAWindow(window, view, out wall);
                ClickPlugInTool(window, view, "WindowToolConstruction", "WindowHowConstructionFree");
                Click(view, ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(6, 2, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseOpening other = Inserted<BaseOpening>(view).Single(o => o != opening);
                Vector3 wallStart = new Vector3(wall.CenterLine.p1), windowStart = opening.Transformation.ExtractTranslate(), otherStart = other.Transformation.ExtractTranslate();
                foreach (BaseObject selected in new BaseObject[] { wall, opening, other })
                    CyApp.ActiveDocument.SelectObject(selected, selected == wall);

                window.InvokeToolClickEvent("MoveSelectionPoint");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(1, -1);
                AssertNear(wallStart + new Vector3(1, -1, 0), wall.CenterLine.p1);
                AssertNear(windowStart + new Vector3(1, -1, 0), opening.Transformation.ExtractTranslate());

                window.InvokeToolClickEvent("Undo");
                AssertNear(wallStart, wall.CenterLine.p1);
                AssertNear(windowStart, opening.Transformation.ExtractTranslate());
                AssertNear(otherStart, other.Transformation.ExtractTranslate());
            });
        }

        /// <summary>Of two walls drawn as a corner, (0,0), (6,0), (6,4), the second is moved with the window's move
        /// command by +1 in x, out of the corner (together with a wall standing apart), and back into it (alone): the
        /// walls' solids follow their joins in the plan, the first wall's solid ends plainly at x = 6, and then both
        /// fill the corner again.</summary>
        [Fact]
        public void AWallMovedOutOfACornerAndBackFillsTheCornerWithTheSolids()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                foreach (Vector3 p in new[] { new Vector3(0, 0, 0), new Vector3(6, 0, 0), new Vector3(6, 4, 0) })
                    ProgramWindow.Point(p.x, p.y);
                ProgramWindow.Key(view, Keys.Escape);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(10, 0);
                ProgramWindow.Point(10, 4);
                ProgramWindow.Key(view, Keys.Escape);
                List<BaseWall> walls = Inserted<BaseWall>(view);
                Assert.Equal(3, walls.Count);
                double half = walls[0].Thickness / 2;
                foreach (double x in new[] { 7.0, 6.0 })
                {
                    CyApp.ActiveDocument.SelectObject(walls[1], true);
                    if (x == 7)
                        CyApp.ActiveDocument.SelectObject(walls[2], false);
                    window.InvokeToolClickEvent("MoveSelectionPoint");
                    ProgramWindow.Point(13 - x, 2);
                    ProgramWindow.Point(x, 2);
                    Assert.Equal(x == 7 ? 6 : 6 + half, walls[0].Solids.GetBounds().BoxMax.x, 6);
                }
                Assert.Equal(6, walls[1].CenterLine.p1.x, 6);
                foreach (BaseWall wall in walls.Take(2))
                {
                    Torvolio.CyVisu.Public.IBounds box = wall.Solids.GetBounds();
                    Assert.Equal(6 + half, box.BoxMax.x, 6);
                    Assert.Equal(-half, box.BoxMin.y, 6);
                }
            });
        }

        /// <summary>A wall with a window, selected and copied with the window's multiple copy command (base point,
        /// target): the copy stands at the target with a copy of the window in it; the original keeps its own.</summary>
        [Fact]
        public void AWallCopiedWithMultiCopyGetsACopyOfItsWindow()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                BaseWall wall;
                BaseOpening opening = RoomWithAWindow(window, view, out wall);
                CyApp.ActiveDocument.SelectObject(wall, true);
                window.InvokeToolClickEvent("MultiCopySelection");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0, -3);

                BaseWall copy = Inserted<BaseWall>(view).Single(w => Math.Abs(w.CenterLine.p1.y + 3) < 1e-6);
                BaseOpening copied = Assert.Single(copy.Openings.Cast<BaseOpening>());
                Assert.NotSame(opening, copied);
                AssertNear(opening.Transformation.ExtractTranslate() + new Vector3(0, -3, 0), copied.Transformation.ExtractTranslate());
                Assert.Same(opening, Assert.Single(wall.Openings.Cast<BaseOpening>()));
            });
        }

        /// <summary>A wall with a window, copied with the window's Copy at point command (reference point, target): the copy
        /// stands at the target with a copy of the window in it, which cuts its hole; one Undo takes the copy out.</summary>
        [Fact]
        public void AWallCopiedAtAPointGetsACopyOfItsWindow()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                BaseWall wall;
                BaseOpening opening = RoomWithAWindow(window, view, out wall);
                CyApp.ActiveDocument.SelectObject(wall, true);
                window.InvokeToolClickEvent("CopySelectionPoint");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(0, -3);

                BaseWall copy = Inserted<BaseWall>(view).Single(w => Math.Abs(w.CenterLine.p1.y + 3) < 1e-6);
                BaseOpening copied = Assert.Single(copy.Openings.Cast<BaseOpening>());
                AssertNear(opening.Transformation.ExtractTranslate() + new Vector3(0, -3, 0), copied.Transformation.ExtractTranslate());
                Assert.Equal((copy.Length * copy.Height - opening.Width * opening.Height) * copy.Thickness, copy.GetVolume(), 6);
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(4, Inserted<BaseWall>(view).Count);
                Assert.Same(opening, Assert.Single(Inserted<BaseOpening>(view)));
            });
        }

        /// <summary>A wall with a window, mirror-copied with the window's mirror copy command about an axis (two points):
        /// the copy stands mirrored with a copy of the window; Undo takes both out again.</summary>
        [Fact]
        public void UndoTakesBackAWallMirrorCopiedWithItsWindow()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                BaseWall wall;
                BaseOpening opening = RoomWithAWindow(window, view, out wall);
                CyApp.ActiveDocument.SelectObject(wall, true);
                window.InvokeToolClickEvent("MirrorCopyAxis");
                ProgramWindow.Point(-1, -2);
                ProgramWindow.Point(10, -2);
                BaseWall copy = Inserted<BaseWall>(view).Single(w => Math.Abs(w.CenterLine.p1.y + 4) < 1e-6);
                Assert.Single(copy.Openings.Cast<BaseOpening>());
                Assert.Equal(5, Inserted<BaseWall>(view).Count);

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(4, Inserted<BaseWall>(view).Count);
                Assert.Same(opening, Assert.Single(Inserted<BaseOpening>(view)));
            });
        }

        /// <summary>"Mirror building" of the building category: two points give the mirror axis; the building's walls
        /// then lie mirrored about it, their outlines in the plan too, and a window with its wall.</summary>
        [Fact]
        public void MirrorBuildingMirrorsTheWallsAboutTheAxis()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMan2D plan = (ViewMan2D)view.ViewMap.ViewMan;
                BaseWall wall;
                BaseOpening opening = RoomWithAWindow(window, view, out wall);
                List<BaseWall> walls = Inserted<BaseWall>(view);
                Func<Vector3, Vector3> mirrored = p => new Vector3(20 - p.x, p.y, p.z);
                Vector3 windowAt = mirrored(opening.Transformation.ExtractTranslate());
                List<Vector3[]> expected = walls.Select(w => new[] { mirrored(w.CenterLine.p1), mirrored(w.CenterLine.p2),
                    mirrored(new Vector3(w.GetPoly2D(plan).GetCenter())) }).ToList();

                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Edit building")).Checked = true;
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("EditBuildingHow2").ToString());
                ProgramWindow.Point(10, 0);
                ProgramWindow.Point(10, 5);

                Assert.Equal(4, Inserted<BaseWall>(view).Count);
                for (int i = 0; i < 4; i++)
                {
                    AssertNear(expected[i][0], walls[i].CenterLine.p1);
                    AssertNear(expected[i][1], walls[i].CenterLine.p2);
                    AssertNear(expected[i][2], new Vector3(walls[i].GetPoly2D(plan).GetCenter()));
                }
                AssertNear(windowAt, opening.Transformation.ExtractTranslate());
            });
        }

        /// <summary>"Copy mirrored" of the building category makes a mirrored copy of the building, its walls and
        /// window; one Undo takes the whole copy back, leaving the one building as it was.</summary>
        [Fact]
        public void UndoTakesBackAMirroredCopyOfTheBuilding()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                BaseWall wall;
                RoomWithAWindow(window, view, out wall);
                Document doc = view.Document;
                Torvolio.CaltaRa.Model.BEnvironment env = Torvolio.CaltaRa.AECManager.GetEnvironment(doc);

                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Edit building")).Checked = true;
                window.InvokeToolClickEvent(ResourceHelper.GetGuid("EditBuildingHow5").ToString());
                ProgramWindow.Point(10, 0);
                ProgramWindow.Point(10, 5);
                Assert.Equal(2, env.Buildings.Count);
                Assert.Equal(8, doc.FindBaseObjectsByType<BaseWall>(true).Count);

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(1, env.Buildings.Count);
                Assert.Equal(4, doc.FindBaseObjectsByType<BaseWall>(true).Count);
                Assert.Single(doc.FindBaseObjectsByType<BaseOpening>(true));
            });
        }

        /// <summary>Clicks a tool of the wall editing category, chosen in the modification toolbar's category menu.</summary>
        static void ClickEditWallTool(MDIParent window, string how)
        {
            UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
            PopupMenuTool categories = (PopupMenuTool)bars.Toolbars["Modification"].Tools["ModificationCategories"];
            ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Edit walls")).Checked = true;
            window.InvokeToolClickEvent(ResourceHelper.GetGuid(how).ToString());
        }

        /// <summary>"Split" of the wall editing category: a click beside the wall splits nothing, a click on the wall
        /// splits it there into two walls end to end. Undo takes the two walls out again, a second Undo (the split's
        /// removal of the wall is an entry of its own) brings the wall back.</summary>
        [Fact]
        public void TheSplitToolSplitsAWallWhereItIsClickedAndUndoBringsItBack()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickEditWallTool(window, "EditWallHow4");
                Click(view, map.WCtoDC(new Vector3(3, 3, 0)));
                Assert.Single(Inserted<BaseWall>(view));
                Click(view, map.WCtoDC(new Vector3(2, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                List<BaseWall> halves = Inserted<BaseWall>(view).OrderBy(w => w.CenterLine.p1.x).ToList();
                Assert.Equal(2, halves.Count);
                Assert.Equal(2, halves[0].Length, 1);
                AssertNear(halves[0].CenterLine.p2, halves[1].CenterLine.p1);
                AssertNear(new Vector3(6, 0, 0), halves[1].CenterLine.p2);

                window.InvokeToolClickEvent("Undo");
                Assert.Empty(Inserted<BaseWall>(view));
                window.InvokeToolClickEvent("Undo");
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                Assert.Equal(6, wall.Length, 6);
            });
        }

        /// <summary>"Intersect" of the wall editing category: a click on a wall and a click on a wall parallel to it is
        /// refused with a message; a click on a wall across it then joins the first wall and that one into a corner,
        /// each wall lengthened to the point where their axes cross.</summary>
        [Fact]
        public void TheIntersectToolJoinsTwoWallsIntoACorner()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                foreach (Vector3[] ends in new[] { new[] { new Vector3(0, 0, 0), new Vector3(5, 0, 0) }, new[] { new Vector3(7, 1, 0), new Vector3(7, 5, 0) },
                    new[] { new Vector3(0, 6, 0), new Vector3(5, 6, 0) } })
                {
                    ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                    ProgramWindow.Point(ends[0].x, ends[0].y);
                    ProgramWindow.Point(ends[1].x, ends[1].y);
                    ProgramWindow.Key(view, Keys.Escape);
                }
                List<BaseWall> walls = Inserted<BaseWall>(view);
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(7, 6, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickEditWallTool(window, "EditWallHow5");
                List<string> answered = ProgramWindow.Answering("OK", () =>
                {
                    Click(view, map.WCtoDC(new Vector3(2, 0, 0)));
                    Click(view, map.WCtoDC(new Vector3(2, 6, 0)));
                });
                Assert.Single(answered);
                Click(view, map.WCtoDC(new Vector3(7, 3, 0)));

                AssertNear(new Vector3(7, 0, 0), walls[0].CenterLine.p2);
                AssertNear(new Vector3(7, 0, 0), walls[1].CenterLine.p1);
                Assert.True(walls[0].HasFixedIntersection(walls[1]));
                AssertNear(new Vector3(5, 6, 0), walls[2].CenterLine.p2);
            });
        }

        /// <summary>"Extend" of the wall editing category: a click near a wall's end and a click beyond it move that end
        /// there along the wall; Escape after the first click leaves the wall as it is.</summary>
        [Fact]
        public void TheExtendToolMovesTheClickedEndOfAWall()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(7, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickEditWallTool(window, "EditWallHow1");
                Click(view, map.WCtoDC(new Vector3(3.5, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                Assert.Equal(4, wall.Length, 6);

                ClickEditWallTool(window, "EditWallHow1");
                Click(view, map.WCtoDC(new Vector3(3.5, 0, 0)));
                Click(view, map.WCtoDC(new Vector3(6, 0, 0)));
                AssertNear(new Vector3(0, 0, 0), wall.CenterLine.p1);
                Assert.Equal(6, wall.CenterLine.p2.x, 1);
                Assert.Equal(0, wall.CenterLine.p2.y, 6);
            });
        }

        /// <summary>"Hole in a wall" placed "free" by a click on a wall cuts its hole through the wall where it stands
        /// (a click beside the wall places none and ends the tool). The hole's and a cut-out's dialogs (Edit/Properties)
        /// list their pages as Hole or Cut-out properties and Top view, its labels read Line properties, Fill properties and
        /// the edge lines, each over its own preview (they read "Hole rep top view", "Cut out properties page", "Cut out rep
        /// top view", "Top view line props", "Top view fill props" and "... edge line props", and stood over another
        /// preview or over none).</summary>
        [Fact]
        public void AHolePlacedInAWallCutsItWhereItStands()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(6, 0, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                double whole = wall.GetVolume();
                ClickPlugInTool(window, view, "HoleWallTool", "HoleHowFree");
                Click(view, map.WCtoDC(new Vector3(3, 3, 0)));
                Assert.Empty(wall.Openings);
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
                ClickPlugInTool(window, view, "HoleWallTool", "HoleHowFree");
                Click(view, map.WCtoDC(new Vector3(3, 0, 0)));
                BaseHole hole = Assert.IsType<BaseHole>(Assert.Single(wall.Openings.Cast<BaseOpening>()));
                Assert.Equal(whole - hole.Width * hole.Height * wall.Thickness, wall.GetVolume(), 6);
                Assert.Equal(new[] { "Hole properties, Opening properties, Top view", "Outer edge line", "Inner edge line", "Fill properties", "Line properties" }, TopViewTexts(window, hole));

                ClickPlugInTool(window, view, "CutOutTool", "CutOutHowFree");
                Click(view, map.WCtoDC(new Vector3(4.5, 0, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                BaseCutOut cutOut = Assert.Single(wall.Openings.OfType<BaseCutOut>());
                Assert.Equal(new[] { "Cut-out properties, Top view", "Edge line", "Fill properties", "Line properties" }, TopViewTexts(window, cutOut));
            });
        }

        /// <summary>The page titles of an opening's dialog (Edit/Properties, then Cancel) and its top view page's labels
        /// from the top, with " cut" after a text too wide for its label and " by" the preview beside or under it if not its own.</summary>
        static List<string> TopViewTexts(MDIParent window, BaseOpening opening)
        {
            CyApp.ActiveDocument.SelectObject(opening, true);
            List<string> texts = new List<string>();
            Assert.Single(ProgramWindow.Answering(form =>
            {
                CyGUI.Base.CyDialogPageContainer pages = ((CyGUI.Base.CyPageDialog)form).PageContainer;
                pages.SelectedPageNode = Nodes(pages.PageNodes).Single(n => n.DialogPage.GetType().Name.EndsWith("RepTopViewPage"));
                texts.Add(string.Join(", ", Nodes(pages.PageNodes).Select(n => n.Text)));
                List<Control> controls = pages.SelectedPageNode.DialogPage.Controls.Cast<Control>().ToList();
                foreach (Label label in controls.OfType<Label>().OrderBy(l => l.Top))
                {
                    Control preview = controls.Where(c => !(c is Label) && c.Bottom > label.Top + label.Height / 2).OrderBy(c => c.Top).FirstOrDefault();
                    texts.Add(label.Text + (TextRenderer.MeasureText(label.Text, label.Font).Width > label.Width ? " cut" : "")
                        + (preview != null && preview.Name == "prv" + label.Name.Substring(3) ? "" : " by " + preview?.Name));
                }
                return ProgramWindow.AllControls(form).OfType<Button>().First(b => b.Text == "Cancel");
            }, () => window.InvokeToolClickEvent("EditProperties")));
            return texts;
        }

        /// <summary>A wall's properties (Edit/Properties), its layout page: "New top" adds a layer, the width typed for it
        /// is that layer's; after OK the wall has both layers and is as thick as the two together. Undo gives it back its
        /// one layer.</summary>
        [Fact]
        public void ALayerAddedOnTheWallsLayoutPageMakesTheWallThicker()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Key(view, Keys.Escape);
                double thickness = Assert.Single(Inserted<BaseWall>(view)).Thickness;
                CyApp.ActiveDocument.SelectObject(Inserted<BaseWall>(view).Single(), true);
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    Torvolio.CyGUI.Base.CyPageDialog dialog = form as Torvolio.CyGUI.Base.CyPageDialog;
                    if (dialog == null)
                        return null;
                    dialog.PageContainer.SelectedPageNode = Nodes(dialog.PageContainer.PageNodes).Single(n => n.ToString() == "Layout properties");
                    Control page = ProgramWindow.AllControls(form).Single(c => c.Name == "layoutControl");
                    ProgramWindow.AllControls(page).OfType<Button>().Single(b => b.Name == "btnNewTop").PerformClick();
                    TextBox width = ProgramWindow.AllControls(ProgramWindow.AllControls(page).Single(c => c.Name == "numWidth")).OfType<TextBox>().Single();
                    Raise(width, "OnEnter");
                    width.Text = 0.1.ToString(System.Globalization.CultureInfo.CurrentCulture);
                    Raise(width, "OnLeave");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Single(answered);
                BaseWall wall = Assert.Single(Inserted<BaseWall>(view));
                Assert.Equal(2, wall.LayoutProps.Layers.Count);
                Assert.Equal(thickness + 0.1, wall.Thickness, 6);
                Assert.Equal(6 * wall.Height * (thickness + 0.1), wall.GetVolume(), 6);

                window.InvokeToolClickEvent("Undo");
                wall = Assert.Single(Inserted<BaseWall>(view));
                Assert.Single(wall.LayoutProps.Layers);
                Assert.Equal(thickness, wall.Thickness, 6);
            });
        }

        static IEnumerable<Torvolio.CyGUI.Base.CyPageNode> Nodes(IEnumerable nodes)
        {
            foreach (Torvolio.CyGUI.Base.CyPageNode node in nodes)
            {
                yield return node;
                foreach (Torvolio.CyGUI.Base.CyPageNode sub in Nodes(node.PageNodes))
                    yield return sub;
            }
        }

        /// <summary>"Numeric input": the walls of its chain stand as interim walls while it runs; another tool
        /// clicked in the middle of the chain ends it, takes the interim walls away and runs.</summary>
        [Fact]
        public void AnotherToolEndsANumericWallChainAndTakesItsInterimWallsAway()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallNumeric");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                ProgramWindow.Point(4, 3);
                List<BaseWall> walls = Inserted<BaseWall>(view);
                Assert.Equal(2, walls.Count);
                Assert.True(walls.All(w => w.IsInterim));

                ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                Assert.Empty(Inserted<BaseWall>(view));
                Wall.WallTool tool = Assert.IsType<Wall.WallTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Assert.False(tool.NumericRefinish);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                Assert.False(Assert.Single(Inserted<BaseWall>(view)).IsInterim);
            });
        }

        /// <summary>"Numeric input": Escape ends the chain of clicked walls and opens the numeric panel on its first
        /// wall; a length typed there (letters change nothing) moves the end of the wall and the walls after it, and OK
        /// puts the walls into the model with that length.</summary>
        [Fact]
        public void ALengthTypedInTheNumericWallPanelIsTheWallsLength()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallNumeric");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                ProgramWindow.Point(4, 3);
                ProgramWindow.Key(view, Keys.Escape);
                Form panel = System.Windows.Forms.Application.OpenForms.Cast<Form>().Single(f => f is Torvolio.CyCore.Tools.ToolOptionsWindow && f.Visible);
                NumericEditor length = ProgramWindow.AllControls(panel).OfType<NumericEditor>().Single(c => c.Name == "edtLength");
                Assert.Equal(4.0, length.Value, 6);
                TextBox text = ProgramWindow.AllControls(length).OfType<TextBox>().Single();
                foreach (string typed in new[] { "6.5", "abc" })
                {
                    Raise(text, "OnEnter");
                    text.Text = typed;
                    Raise(text, "OnLeave");
                }
                Assert.Equal(6.5, length.Value, 6);
                ProgramWindow.AllControls(panel).OfType<Button>().Single(b => b.Name == "btnOK").PerformClick();

                List<BaseWall> walls = Inserted<BaseWall>(view);
                Assert.Equal(2, walls.Count);
                Assert.True(walls.All(w => !w.IsInterim));
                BaseWall first = walls.Single(w => Math.Abs(w.CenterLine.p1.y) < 1e-6 && Math.Abs(w.CenterLine.p2.y) < 1e-6);
                Assert.Equal(6.5, first.Length, 6);
                Assert.Equal(3.0, walls.Single(w => w != first).Length, 6);
            });
        }

        /// <summary>"Numeric input": Escape ends the chain of clicked walls and opens the numeric panel; Escape pressed in
        /// the plan while the panel is open cancels it as its Cancel button does: the unfinished walls are taken away and
        /// the wall tool goes on, until a further Escape ends it.</summary>
        [Fact]
        public void EscapeInTheNumericWallPanelTakesItsUnfinishedWallsAway()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "WallOuter", "WallNumeric");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                ProgramWindow.Point(4, 3);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.IsType<Wall.NumInputWallTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Assert.Equal(2, Inserted<BaseWall>(view).Count);

                ProgramWindow.Key(view, Keys.Escape);
                Assert.Empty(Inserted<BaseWall>(view));
                Assert.IsType<Wall.WallTool>(CyApp.ActiveDocument.ToolStack.Peek());
                Assert.DoesNotContain(System.Windows.Forms.Application.OpenForms.Cast<Form>(), f => f is Torvolio.CyCore.Tools.ToolOptionsWindow && f.Visible);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.True(CyApp.ActiveDocument.ToolStack.IsEmpty);
            });
        }

        /// <summary>Raises a focus event of a control (OnEnter, OnLeave) as the window system raises it.</summary>
        static void Raise(Control control, string what)
        {
            typeof(Control).GetMethod(what, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(EventArgs) }, null)
                .Invoke(control, new object[] { EventArgs.Empty });
        }

        /// <summary>The single foundation's rectangle tool takes two corners and puts a foundation on that rectangle,
        /// as thick as its properties say; a thickness typed in its properties dialog reaches it, and Undo gives the
        /// foundation its thickness back.</summary>
        [Fact]
        public void TheFoundationRectangleToolPutsAFoundationOnItsTwoCorners()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "FoundationToolData", "FoundationToolRect");
                ProgramWindow.Point(1, 1);
                ProgramWindow.Point(3, 2);
                BaseFoundation foundation = Assert.Single(Inserted<BaseFoundation>(view));
                Torvolio.CyVisu.Public.IBounds box = foundation.Solids.GetBounds();
                AssertNear(new Vector3(1, 1, box.BoxMin.z), box.BoxMin);
                AssertNear(new Vector3(3, 2, box.BoxMax.z), box.BoxMax);
                double thickness = foundation.FoundationProps.Thickness;
                Assert.Equal(thickness, box.BoxMax.z - box.BoxMin.z, 6);

                CyApp.ActiveDocument.SelectObject(foundation, true);
                Assert.Single(TypeInProperties(window, "edtThickness", 0.5));
                Assert.Equal(0.5, Assert.Single(Inserted<BaseFoundation>(view)).FoundationProps.Thickness, 6);
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(thickness, Assert.Single(Inserted<BaseFoundation>(view)).FoundationProps.Thickness, 6);
            });
        }

        /// <summary>The single foundation's circle tools: "two points, diameter" on (0,0) and (6,0) shows and puts a round
        /// footing of diameter 6 between its points; "two points, radius" on (10,0) and (13,4) one round (10,0) of radius
        /// 5.</summary>
        [Fact]
        public void TheFoundationCircleToolsPutTheFootingOnTheirDiameterOrRadius()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                Action<double, double, double, Torvolio.CyVisu.Public.IBounds> round = (x, y, r, box) =>
                {
                    Assert.True(Math.Abs(box.BoxMin.x - (x - r)) < 0.01 && Math.Abs(box.BoxMax.x - (x + r)) < 0.01, "x " + box.BoxMin.x + " to " + box.BoxMax.x);
                    Assert.True(Math.Abs(box.BoxMin.y - (y - r)) < 0.01 && Math.Abs(box.BoxMax.y - (y + r)) < 0.01, "y " + box.BoxMin.y + " to " + box.BoxMax.y);
                };
                ClickPlugInTool(window, view, "FoundationToolData", "FoundationCircleTwoPointsDiameter");
                ProgramWindow.Point(0, 0);
                CyCore.Tools.Tool tool = CyApp.ActiveDocument.ToolStack.Peek();
                CyMath.Geo3D.Poly3 shown = (CyMath.Geo3D.Poly3)typeof(CyCore.Cursors.CursorPolygon).GetMethod("GetCursorPoly", BindingFlags.Instance | BindingFlags.NonPublic)
                    .Invoke(tool.Cursor, new object[] { new Vector3(6, 0, 0) });
                Assert.Equal(0, shown.Points.Min(p => p.x), 6);
                Assert.Equal(6, shown.Points.Max(p => p.x), 6);
                ProgramWindow.Point(6, 0);
                round(3, 0, 3, Assert.Single(Inserted<BaseFoundation>(view)).Solids.GetBounds());
                CyApp.ActiveDocument.ToolStack.AbortAllTools();

                ClickPlugInTool(window, view, "FoundationToolData", "FoundationCircleTwoPointsRadius");
                ProgramWindow.Point(10, 0);
                ProgramWindow.Point(13, 4);
                round(10, 0, 5, Assert.Single(Inserted<BaseFoundation>(view), f => f.Solids.GetBounds().BoxMax.x > 7).Solids.GetBounds());
            });
        }

        /// <summary>The single foundation's polygon, rectangle and circle tools on the storey of a new document: the point
        /// each takes from the mouse in the plan lies on one working plane, the storey's height less the foundation's
        /// thickness.</summary>
        [Fact]
        public void TheFoundationToolsTakeTheirPointsOnOneWorkingPlane()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                Point at = ((ViewMapGeo)view.ViewMap).WCtoDC(new Vector3(1, 1, 0));
                Func<string, double> z = how =>
                {
                    ClickPlugInTool(window, view, "FoundationToolData", how);
                    ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, MouseButtons.None);
                    double taken = CyApp.ActiveDocument.ToolStack.Peek().CurrentPoint.z;
                    CyApp.ActiveDocument.ToolStack.AbortAllTools();
                    return taken;
                };
                double thickness = ((CaltaRa.Elements.Foundation.BaseFoundationProperties)CyApp.BaseProps.FindBasePropertiesList(typeof(BaseFoundation), 0)
                    .GetTypedObject(typeof(CaltaRa.Elements.Foundation.BaseFoundationProperties))).Thickness;
                Assert.True(thickness > 0);
                double plane = view.ActiveFoil.WorkingPlane.PlanePoint.z + CaltaRa.AECManager.GetStoryFromFoil(CyApp.ActiveDocument, view.ActiveFoil).Height - thickness;
                Assert.Equal(plane, z("FoundationToolPoly"), 6);
                Assert.Equal(plane, z("FoundationToolRect"), 6);
                Assert.Equal(plane, z("FoundationCircleTwoPointsRadius"), 6);
            });
        }

        /// <summary>A ceiling drawn with its rectangle tool gets a hole from the ceiling hole tool ("free") at a click
        /// on it in the plan: the hole is one of the ceiling's openings and cuts the ceiling's solid, and the ceiling's area
        /// is its top face's, round the hole.</summary>
        [Fact]
        public void AHolePlacedInACeilingCutsIt()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "CeilingTool", "CeilingHowRect");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 5);
                ProgramWindow.Key(view, Keys.Escape);
                BaseCeiling ceiling = Assert.Single(Inserted<BaseCeiling>(view));
                double volume = ceiling.GetVolume();
                Assert.Equal(30 * ceiling.Thickness, volume, 6);
                Assert.Equal(30, ceiling.GetArea(), 6);

                ClickPlugInTool(window, view, "HoleCeilingTool", "HoleHowFree");
                Click(view, ((ViewMapGeo)view.ViewMap).WCtoDC(new Vector3(2, 2, 0)));
                BaseHole hole = Assert.Single(Inserted<BaseHole>(view));
                Assert.Contains(hole, ceiling.Openings.Cast<object>());
                Assert.True(ceiling.GetVolume() < volume - 1e-6);
                Assert.Equal(ceiling.GetVolume() / ceiling.Thickness, ceiling.GetArea(), 6);
            });
        }

        /// <summary>Edit/Properties of the selected object: the page that holds the named editor is chosen, the value
        /// typed into it and the dialog confirmed; returns the dialogs answered.</summary>
        static List<string> TypeInProperties(MDIParent window, string editor, double value)
        {
            return ProgramWindow.Answering(form =>
            {
                CyGUI.Base.CyPageDialog dialog = (CyGUI.Base.CyPageDialog)form;
                NumericEditor field = null;
                foreach (CyGUI.Base.CyPageNode node in dialog.PageContainer.PageNodes.Cast<CyGUI.Base.CyPageNode>()
                    .SelectMany(n => new[] { n }.Concat(n.PageNodes.Cast<CyGUI.Base.CyPageNode>())))
                {
                    dialog.PageContainer.SelectedPageNode = node;
                    field = ProgramWindow.AllControls(form).OfType<NumericEditor>().FirstOrDefault(c => c.Name == editor && c.Visible);
                    if (field != null)
                        break;
                }
                TextBox text = ProgramWindow.AllControls(field).OfType<TextBox>().Single();
                typeof(Control).GetMethod("OnEnter", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(text, new object[] { EventArgs.Empty });
                text.Text = value.ToString(System.Globalization.CultureInfo.CurrentCulture);
                typeof(Control).GetMethod("OnLeave", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(text, new object[] { EventArgs.Empty });
                return ProgramWindow.Confirm(form);
            }, () => window.InvokeToolClickEvent("EditProperties"));
        }

        /// <summary>The under beam tool ("two points") puts a beam, not a wall, between its two points; its width typed
        /// on the beam's page of its properties dialog widens its solid, and Undo takes the width back.</summary>
        [Fact]
        public void ABeamFromItsToolGetsItsWidthInItsPropertiesDialog()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "BearerUnderBeam", "BearerHow2");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                ProgramWindow.Key(view, Keys.Escape);
                BaseBearer beam = Assert.Single(Inserted<BaseWall>(view).OfType<BaseBearer>());
                Assert.Equal(4, beam.Length, 6);
                double width = beam.Thickness;

                CyApp.ActiveDocument.SelectObject(beam, true);
                Assert.Single(TypeInProperties(window, "edtWidth", 0.3));
                beam = Assert.Single(Inserted<BaseBearer>(view));
                Assert.Equal(0.3, beam.Thickness, 6);
                Torvolio.CyVisu.Public.IBounds box = beam.Solids.GetBounds();
                Assert.Equal(0.3, box.BoxMax.y - box.BoxMin.y, 6);

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(width, Assert.Single(Inserted<BaseBearer>(view)).Thickness, 6);
            });
        }

        /// <summary>The strip foundation tool ("two points") puts a strip foundation, not a wall, between its two
        /// points.</summary>
        [Fact]
        public void TheStripFoundationToolPutsAStripFoundationBetweenItsPoints()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "FoundationToolDataStrip", "FoundationToolSingleStrip");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                BaseStripFoundation strip = Assert.Single(Inserted<BaseWall>(view).OfType<BaseStripFoundation>());
                Assert.Equal(4, strip.Length, 6);
            });
        }

        /// <summary>The elliptical support tool places an elliptical support at its click: the support counts its
        /// footprint as an ellipse (contact area pi/4 * width * depth) and has the four axis ends as anchors.</summary>
        [Fact]
        public void TheEllipticalSupportToolPlacesAnEllipticalSupport()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ClickPlugInTool(window, view, "SupportEllipticalTool", "SupportHowFree");
                ProgramWindow.Point(1, 1);
                ProgramWindow.Key(view, Keys.Escape);
                BaseSupport support = Assert.Single(Inserted<BaseSupport>(view));
                Assert.Equal(Math.PI / 4 * support.Width * support.Depth, support.GetArea(BaseSupport.SupportAreaType.ContactArea), 6);
                Assert.Equal(8, support.AnchorPoints.Count);
            });
        }

        /// <summary>"Facade wall", point by point (0,0), (5,0), its grid dialog confirmed: the facade grid is built
        /// along the wall when the tool ends. Built again, as applying its properties does, each column is as high as
        /// its fields together, as it was after the first build.</summary>
        [Fact]
        public void AFacadeGridBuiltAgainKeepsItsColumnHeights()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ProgramWindow.Answering("OK", () =>
                {
                    ClickPlugInTool(window, view, "WallFacade", "WallHow1");
                    ProgramWindow.Point(0, 0);
                    ProgramWindow.Point(5, 0);
                    ProgramWindow.Key(view, Keys.Escape);
                    ProgramWindow.Key(view, Keys.Escape);
                });
                var grid = Assert.Single(Inserted<Torvolio.CaltaRa.Elements.Wall.FacadeGrid.FacadeWallGridElement>(view));
                Assert.NotEmpty(grid.Columns);
                Assert.All(grid.Columns, c => Assert.Equal(c.Column.GridFields.Sum(f => f.Height), c.Props.Height, 6));

                ((Torvolio.CaltaRa.Elements.Grids.BaseGridProperties)grid.Props).BuildCrossGrid();
                Assert.All(grid.Columns, c => Assert.Equal(c.Column.GridFields.Sum(f => f.Height), c.Props.Height, 6));
            });
        }
    }
}
