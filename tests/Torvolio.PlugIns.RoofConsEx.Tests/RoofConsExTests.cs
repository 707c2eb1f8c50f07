using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyNcStruct.PartsList;
using Torvolio.CyPlugIn;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.RoofConsEx.Tests
{
    public class RoofConsExTests
    {
        /// <summary>A new document with a plan view and a hipped roof over an 11 m x 7.5 m plan drawn with the roof
        /// construction's rectangle tool, its dialog confirmed (with "With rafter" and "With collar beams" ticked on its
        /// wood construction page if asked); the plan is zoomed out until the roof is in view.</summary>
        static BaseRoofShape DrawRoof(Torvolio.ZenlaFen.MDIParent window, bool withTimbers = false)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            IPlugIn plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).Single(p => p is Torvolio.PlugIns.RoofConstruction.RoofConstruction);
            plugIn.GetType().GetMethod("OnHowRoofRect", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { CyApp.ActiveView, Guid.Empty });
            Assert.Equal(Tool.Result.GoOn, ProgramWindow.Point(0, 0));
            ProgramWindow.Answering(form =>
            {
                foreach (CheckBox tick in ProgramWindow.AllControls(form).OfType<CheckBox>().Where(c => withTimbers && (c.Name == "chkWithRafter" || c.Name == "chkWithCollarBeams")))
                    tick.Checked = true;
                return ProgramWindow.Confirm(form);
            }, () => Assert.Equal(Tool.Result.Finished, ProgramWindow.Point(11, 7.5)));
            var view = (Torvolio.ZenlaFen.View2D)CyApp.ActiveView;
            var map = (ViewMap2D)view.ViewMap;
            ProgramWindow.Key(view, Keys.Escape);
            for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(11, 7.5, 0))); step++)
                window.InvokeToolClickEvent("ZoomOut");
            return Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false).Cast<BaseRoofShape>());
        }

        /// <summary>With the extension loaded, the roof tools make the extended roof: a hipped roof over 11 m x 7.5 m
        /// drawn with "With rafter" and "With collar beams" ticked on its wood construction page gets common rafters
        /// and collar beams in its timber list besides its four hip rafters (each longer than the roof's run); the common
        /// rafters run up the slope from the eaves to the ridge (4.25 m in plan at 45°), the jack rafters beside the hips
        /// are shorter; the centre purlins lie under the rafters at their height above the floor (2.9 m), more than 2 m in
        /// from the eaves, not over the inferior purlins.</summary>
        [Fact]
        public void ANewRoofGetsTheRaftersAndCollarBeamsOfItsWoodConstruction()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                IPlugIn plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).Single(p => p is Torvolio.PlugIns.RoofConstruction.RoofConstruction);
                plugIn.GetType().GetMethod("OnHowRoofRect", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { CyApp.ActiveView, Guid.Empty });
                ProgramWindow.Point(0, 0);
                ProgramWindow.Answering(form =>
                {
                    foreach (CheckBox tick in ProgramWindow.AllControls(form).OfType<CheckBox>().Where(c => c.Name == "chkWithRafter" || c.Name == "chkWithCollarBeams"))
                        tick.Checked = true;
                    return ProgramWindow.Confirm(form);
                }, () => ProgramWindow.Point(11, 7.5));
                BaseRoofShape roof = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false).Cast<BaseRoofShape>());
                var structure = roof.CreateRoofStructureTree();
                structure.CreateSolids(null);
                var parts = new TimberList(structure).Create().Cast<TimberPart>().ToList();
                var rafters = parts.Where(p => p.NodeRef.Typ == Torvolio.CyNcStruct.NcNodeTypes.AxisTyp.Timber.eRAFTER).ToList();
                TimberPart common = rafters.OrderByDescending(p => p.Cnt).First();
                Assert.True(common.Size.x >= 4.25 / Math.Cos(Math.PI / 4), common.Size.ToString());
                Assert.All(rafters, p => Assert.True(p.Size.x <= common.Size.x + 1e-6, p.NodeRef.Name + " " + p.Size));
                Assert.Contains(parts, p => p.NodeRef.Typ == Torvolio.CyNcStruct.NcNodeTypes.AxisTyp.Timber.eCOLLARBEAM);
                TimberPart hips = Assert.Single(parts, p => p.NodeRef.Typ == Torvolio.CyNcStruct.NcNodeTypes.AxisTyp.Timber.eHIPRAFTER);
                Assert.Equal(4, hips.Cnt);
                Assert.True(hips.Size.x > 3.75, hips.Size.ToString());
                var centrePurlins = roof.FindChildren(null, true).OfType<FenviVan.MelvaTix.Elements.Beams.BeamPurlin>()
                    .Where(p => p.Bough.Attributes.Find("Purlin").mVal == "TypPurlin").ToList();
                Assert.NotEmpty(centrePurlins);
                foreach (var purlin in centrePurlins)
                {
                    var axis = new Torvolio.CyNcStruct.Lib3D.NcPage(purlin.Bough, Torvolio.CyNcStruct.eRefPageTyp.Auto, true).GetRay(0, 0);
                    Vector3 middle = axis.Org + 0.5 * axis.Dir;
                    Assert.True(new[] { middle.x, 11 - middle.x, middle.y, 7.5 - middle.y }.Min() > 2.0, axis.Org + " " + axis.End);
                }
            });
        }

        /// <summary>A hipped roof drawn with "With rafter" and "With collar beams" ticked keeps its rafters and collar
        /// beams when its properties (Edit/Properties on the selected roof) are confirmed unchanged: OK builds the roof
        /// again with as many of each.</summary>
        [Fact]
        public void TheRoofsPropertiesConfirmedUnchangedKeepItsRaftersAndCollarBeams()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, true);
                Func<Type, int> count = typ => Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false).Cast<BaseRoofShape>()).FindChildren(typ, true).Count;
                int rafters = count(typeof(BeamRafter)), collarBeams = count(typeof(BeamTiePiece));
                Assert.True(rafters > 0 && collarBeams > 0, rafters + " " + collarBeams);
                CyApp.ActiveDocument.SelectObject(roof, true);
                Assert.Single(ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => window.InvokeToolClickEvent("EditProperties")));
                Assert.Equal(rafters, count(typeof(BeamRafter)));
                Assert.Equal(collarBeams, count(typeof(BeamTiePiece)));
            });
        }

        /// <summary>The page of the given kind of a roof dialog, chosen in its tree.</summary>
        internal static T Page<T>(CyPageDialog dialog) where T : Control
        {
            var nodes = new List<CyPageNode>(dialog.PageContainer.PageNodes.Cast<CyPageNode>());
            for (int i = 0; i < nodes.Count; i++)
                nodes.AddRange(nodes[i].PageNodes.Cast<CyPageNode>());
            CyPageNode node = nodes.First(n => n.DialogPage is T);
            dialog.PageContainer.SelectedPageNode = node;
            return (T)(Control)node.DialogPage;
        }

        /// <summary>The text box of a numeric field of a page: <paramref name="typed"/> is typed into it as a user
        /// types (the field entered and left); returns the text it showed before.</summary>
        static string Field(Control page, string field, string typed = null)
        {
            TextBox box = ProgramWindow.AllControls(ProgramWindow.AllControls(page).First(c => c.Name == field)).OfType<TextBox>().Single();
            string shown = box.Text;
            foreach (string focus in typed == null ? new string[0] : new[] { "OnEnter", "OnLeave" })
            {
                if (focus == "OnLeave")
                    box.Text = typed;
                typeof(Control).GetMethod(focus, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(box, new object[] { EventArgs.Empty });
            }
            return shown;
        }

        /// <summary>The cross section (width, height) of the roof's collar beams in its timber list.</summary>
        static Vector2 CollarBeams()
        {
            BaseRoofShape roof = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false).Cast<BaseRoofShape>());
            var structure = roof.CreateRoofStructureTree();
            structure.CreateSolids(null);
            var parts = new TimberList(structure).Create().Cast<TimberPart>().Where(p => p.NodeRef.Typ == Torvolio.CyNcStruct.NcNodeTypes.AxisTyp.Timber.eCOLLARBEAM).ToList();
            Assert.NotEmpty(parts);
            return new Vector2(parts[0].Size.y, parts[0].Size.z);
        }

        /// <summary>The roof's properties (Edit/Properties on the selected roof): rafters 0.10 x 0.20 and collar beams
        /// 0.06 x 0.18 typed on the wood dimensions page (a wrong collar beam width typed first); OK gives the collar
        /// beams the section typed for them, not the rafters'; Undo gives them their section back.</summary>
        [Fact]
        public void CollarBeamSizesTypedInTheRoofsPropertiesAreTakenAndUndoTakesThemBack()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, true);
                CyApp.ActiveDocument.SelectObject(roof, true);
                Vector2 before = CollarBeams();
                Assert.Single(ProgramWindow.Answering(form =>
                {
                    var page = Page<Torvolio.PlugIns.RoofConstruction.WoodDimensionsPage>((CyPageDialog)form);
                    Field(page, "numRafterWidth", "0.1");
                    Field(page, "numRafterHeight", "0.2");
                    Field(page, "numCollarBeamWidth", "0.6");
                    Field(page, "numCollarBeamWidth", "0.06");
                    Field(page, "numCollarBeamHeight", "0.18");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties")));
                Vector2 typed = CollarBeams();
                Assert.Equal(0.06, typed.x, 6);
                Assert.Equal(0.18, typed.y, 6);

                window.InvokeToolClickEvent("Undo");
                Vector2 undone = CollarBeams();
                Assert.Equal(before.x, undone.x, 6);
                Assert.Equal(before.y, undone.y, 6);
            });
        }

        /// <summary>The new roof's dialog shows the section's pitch in degrees (45) and takes a pitch typed in degrees
        /// (a wrong one typed first), also when the user goes to the wood dimensions page and back before OK (the
        /// section page fills its fields again from the roof's values when it is shown): the roof over 9.6 m x 6.4 m
        /// gets a front surface at 35 degrees.</summary>
        [Fact]
        public void APitchTypedInDegreesInTheNewRoofsDialogIsTaken()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                IPlugIn plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).Single(p => p is Torvolio.PlugIns.RoofConstruction.RoofConstruction);
                plugIn.GetType().GetMethod("OnHowRoofRect", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { CyApp.ActiveView, Guid.Empty });
                ProgramWindow.Point(0, 0);
                string shown = null;
                ProgramWindow.Answering(form =>
                {
                    var page = Page<Torvolio.PlugIns.RoofConstruction.RoofSectionPage>((CyPageDialog)form);
                    shown = Field(page, "numPitch", "53");
                    Field(page, "numPitch", "35");
                    Page<Torvolio.PlugIns.RoofConstruction.WoodDimensionsPage>((CyPageDialog)form);
                    Page<Torvolio.PlugIns.RoofConstruction.RoofSectionPage>((CyPageDialog)form);
                    return ProgramWindow.Confirm(form);
                }, () => ProgramWindow.Point(9.6, 6.4));
                Assert.Equal(45, double.Parse(shown, System.Globalization.CultureInfo.CurrentCulture), 6);
                BaseRoofShape roof = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false).Cast<BaseRoofShape>());
                BaseRoofSection front = roof.FindChildren(typeof(BaseRoofSection), false).Cast<BaseRoofSection>().First();
                Torvolio.CyRoof.CyRoofSurface surface = front.FindChildren(typeof(BaseRoofSurface), true).Cast<BaseRoofSurface>().Select(f => f.RoofSurface).First(f => f != null);
                Vector3 a = surface.Points[0], b = surface.Points[1], c = surface.Points[surface.Points.Count - 1];
                Vector3 normal = (b - a).CrossProduct(c - a);
                Assert.Equal(35.0, Math.Acos(Math.Abs(normal.z) / normal.Length) * 180 / Math.PI, 3);
            });
        }

        /// <summary>The plug-in's entry under its key in the resources (a group first, then its tool), clicked in
        /// the window.</summary>
        static void Entry(Torvolio.ZenlaFen.MDIParent window, string group, string tool)
        {
            window.InvokeToolClickEvent(ResourceHelper.GetGuid(group).ToString());
            window.InvokeToolClickEvent(ResourceHelper.GetGuid(tool).ToString());
        }

        /// <summary>A user's click at a point of the plan (the mouse moved there first).</summary>
        static void ClickAt(double x, double y)
        {
            var view = (Torvolio.ZenlaFen.View2D)CyApp.ActiveView;
            System.Drawing.Point at = ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(x, y, 0));
            ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, MouseButtons.None);
            ProgramWindow.Click(view, at.X, at.Y);
        }

        /// <summary>Roof hole, rectangle: a click on the roof's front surface in the plan picks it, the two corners
        /// of the hole are typed (a click would snap to the rafters), and the roof's front crease then holds the hole:
        /// 1 m x 1 m in the plan.</summary>
        [Fact]
        public void ARoofHoleRectangleIsCutIntoThePickedSurface()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window);
                Entry(window, "InsertRoofHole", "howRoofHoleRect");
                ClickAt(5.5, 1.5);
                ProgramWindow.Point(5, 1);
                ProgramWindow.Point(6, 2);
                RoofOpening hole = Assert.Single(roof.FindChildren(typeof(RoofOpening), true).Cast<RoofOpening>());
                BaseRoofCrease front = (BaseRoofCrease)roof.FindChildren(typeof(BaseRoofCrease), true)[0];
                Assert.Same(front, hole.Parent);
                List<Vector3> contour = ((RoofOpeningProperties)hole.Properties[0]).ConturPolygon.Points.Cast<Vector3>().ToList();
                Assert.Equal(1.0, contour.Max(p => p.x) - contour.Min(p => p.x), 1);
                Assert.Equal(1.0, contour.Max(p => p.y) - contour.Min(p => p.y), 1);
            });
        }

        /// <summary>Roof hole, polygon: the picked front surface gets a hole of the three points clicked on it,
        /// closed by Return.</summary>
        [Fact]
        public void ARoofHolePolygonIsCutIntoThePickedSurface()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window);
                Entry(window, "InsertRoofHole", "howRoofHolePoly");
                ClickAt(5.5, 1.5);
                ClickAt(5, 1);
                ClickAt(6, 1);
                ClickAt(5.5, 2);
                ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Return);
                RoofOpening hole = Assert.Single(roof.FindChildren(typeof(RoofOpening), true).Cast<RoofOpening>());
                Assert.Equal(3, ((RoofOpeningProperties)hole.Properties[0]).ConturPolygon.Points.Count);
            });
        }

        /// <summary>Roof verges: a click picks the front surface, the next clicks give the verge's edge and its
        /// overhang; the verge is placed.</summary>
        [Fact]
        public void AVergeIsPlacedOnThePickedSurface()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Entry(window, "InsertRoofVerges", "howRoofVerges");
                ClickAt(5.5, 1.5);
                ClickAt(3, 1);
                ClickAt(8, 1);
                ClickAt(8, 0.5);
                ClickAt(8, -1);
                Assert.NotEmpty(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofDragg>(false));
            });
        }

        /// <summary>Battens of a single surface: a click on the front surface opens the battens dialog, its preview and
        /// its tabs beside the OK/Cancel bar, the selected tab's page under the tab strip. (Its resources put them under
        /// a full-height empty strip, and pages of no tab lay over the tab strip.)</summary>
        [Fact]
        public void BattensOpenTheirDialogForThePickedSurface()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Entry(window, "InsertBattens", "BattensSingleSurfaces");
                Form shown = null;
                List<string> misplaced = new List<string>();
                ProgramWindow.Answering(form =>
                {
                    shown = form;
                    ProgramWindow.Misplaced(form, misplaced);
                    ProgramWindow.Misplaced(form.Controls.Find("tabCommon", true)[0], misplaced);
                    return ProgramWindow.Confirm(form);
                }, () => ClickAt(5.5, 1.5));
                Assert.IsType<Torvolio.PlugIns.RoofConsEx.RoofProfile.RoofBattensForm>(shown);
                Assert.Empty(misplaced);
            });
        }

        /// <summary>Hall purlins of all surfaces: a click on the roof opens the hall purlins dialog, laid out as the
        /// battens dialog.</summary>
        [Fact]
        public void HallPurlinsOpenTheirDialogForThePickedRoof()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Entry(window, "InsertHallPur", "HallPurAllSurfaces");
                Form shown = null;
                List<string> misplaced = new List<string>();
                ProgramWindow.Answering(form =>
                {
                    shown = form;
                    ProgramWindow.Misplaced(form, misplaced);
                    ProgramWindow.Misplaced(form.Controls.Find("tabCommon", true)[0], misplaced);
                    return ProgramWindow.Confirm(form);
                }, () => ClickAt(5.5, 1.5));
                Assert.IsType<Torvolio.PlugIns.RoofConsEx.RoofProfile.HallPurlinsForm>(shown);
                Assert.Empty(misplaced);
            });
        }

        /// <summary>A second roof over the plan from (8, 3) to (15, 10), overlapping the first.</summary>
        static void DrawSecondRoof(Torvolio.ZenlaFen.MDIParent window)
        {
            IPlugIn plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).Single(p => p is Torvolio.PlugIns.RoofConstruction.RoofConstruction);
            plugIn.GetType().GetMethod("OnHowRoofRect", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { CyApp.ActiveView, Guid.Empty });
            ProgramWindow.Point(8, 3);
            ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => ProgramWindow.Point(15, 10));
            var view = (Torvolio.ZenlaFen.View2D)CyApp.ActiveView;
            ProgramWindow.Key(view, Keys.Escape);
            for (int step = 0; step < 20 && !view.ClientRectangle.Contains(((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(15, 10, 0))); step++)
                window.InvokeToolClickEvent("ZoomOut");
        }

        /// <summary>Merge roofs: a click on each of two overlapping roofs in the plan merges them into one roof group,
        /// which holds both.</summary>
        [Fact]
        public void TwoRoofsPickedInThePlanAreMerged()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                DrawSecondRoof(window);
                Entry(window, "InsertConflateRoofs", "howConflateRoofs");
                ClickAt(5.5, 1.0);
                ClickAt(13, 9.5);
                BaseRoofMergeGroup group = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofMergeGroup>(false).Cast<BaseRoofMergeGroup>());
                Assert.Equal(2, group.Children.OfType<BaseRoofShape>().Count());
            });
        }

        /// <summary>Round roof: the centre and a point of the circle (radius 5 m) clicked in the plan, the dialog
        /// confirmed, a roof is inserted.</summary>
        [Fact]
        public void ARoundRoofIsInsertedFromItsCentreAndRadius()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                Entry(window, "InsertRoofCircFloor", "howRoofCircFloor");
                ProgramWindow.Point(0, 0);
                Assert.Single(ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => ProgramWindow.Point(5, 0)));
                Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false));
            });
        }

        /// <summary>Merge roofs in different foils: its selection takes the roofs of all foils; a click on each of
        /// the two roofs (here both in the story's foil) merges them into one roof group.</summary>
        [Fact]
        public void TwoRoofsPickedAcrossTheFoilsAreMerged()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                DrawSecondRoof(window);
                Entry(window, "InsertConflateRoofsInDifferentFoils", "howConflateRoofsInDifferentFoils");
                ClickAt(5.5, 1.0);
                ClickAt(13, 9.5);
                BaseRoofMergeGroup group = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofMergeGroup>(false).Cast<BaseRoofMergeGroup>());
                Assert.Equal(2, group.Children.OfType<BaseRoofShape>().Count());
            });
        }

        /// <summary>The bar elements the document holds.</summary>
        static List<global::DortaRo.Elements.BarElements.BarBaseElement> Bars()
        {
            return CyApp.ActiveDocument.FindBaseObjectsByType<global::DortaRo.Elements.BarElements.BarBaseElement>(false)
                .Cast<global::DortaRo.Elements.BarElements.BarBaseElement>().ToList();
        }

        /// <summary>Bar element from two points: two clicks in the plan open the bar's dialog with its pages; OK
        /// puts the bar into the document.</summary>
        [Fact]
        public void ABarElementFromTwoPointsIsInsertedAfterItsDialog()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                Entry(window, "InsertBarElements", "howBarEle2P");
                ClickAt(0, 0);
                CyPageDialog dialog = null;
                ProgramWindow.Answering(form => { dialog = (CyPageDialog)form; return ProgramWindow.Confirm(form); }, () => ClickAt(4, 0));
                Assert.Contains(dialog.PageContainer.PageNodes.Cast<CyPageNode>(), n => n.DialogPage is global::DortaRo.Elements.Pages.BarEleBasePage);
                Assert.Single(Bars());
            });
        }

        /// <summary>Bar element in a plane from two points: the front surface picked, two clicks on it and the bar's
        /// dialog confirmed put the bar into the document.</summary>
        [Fact]
        public void ABarElementOnAPickedSurfaceIsInserted()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Entry(window, "InsertBarElements", "howBarElePlane2P");
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => { ClickAt(5.5, 1.5); ClickAt(5, 1); ClickAt(6, 2); });
                Assert.Single(Bars());
            });
        }

        /// <summary>Plumb rafter: the front surface picked, two clicks on it and the dialog confirmed put the rafter
        /// (a bar element) into the document.</summary>
        [Fact]
        public void APlumbRafterOnAPickedSurfaceIsInserted()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Entry(window, "InsertBarElements", "howRafterPlumb");
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => { ClickAt(5.5, 1.5); ClickAt(5, 0); ClickAt(5, 3); });
                Assert.Single(Bars());
            });
        }

        /// <summary>A value typed into a numeric field of a dialog as a user types it (the field entered and left).</summary>
        static void Type(Control form, string field, double value)
        {
            TextBox box = ProgramWindow.AllControls(ProgramWindow.AllControls(form).First(c => c.Name == field)).OfType<TextBox>().Single();
            foreach (string focus in new[] { "OnEnter", "OnLeave" })
            {
                if (focus == "OnLeave")
                    box.Text = value.ToString(System.Globalization.CultureInfo.CurrentCulture);
                typeof(Control).GetMethod(focus, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(EventArgs) }, null)
                    .Invoke(box, new object[] { EventArgs.Empty });
            }
        }

        /// <summary>Battens of a single surface: the front surface picked, "With battens" ticked and a batten distance of
        /// 0.33 m typed, OK puts the battens on the front surface, their laths 0.33 m apart; Undo takes them away and keeps
        /// the roof.</summary>
        [Fact]
        public void BattensTypedForThePickedSurfaceArePlacedAndUndoTakesThemAway()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window);
                Entry(window, "InsertBattens", "BattensSingleSurfaces");
                ProgramWindow.Answering(form =>
                {
                    ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "chkWithBattens").Checked = true;
                    Type(form, "numLathDistance", 0.33);
                    return ProgramWindow.Confirm(form);
                }, () => ClickAt(5.5, 1.5));
                BeamBattens battens = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BeamBattens>(false).Cast<BeamBattens>());
                Assert.Same(roof.FindChildren(typeof(BaseRoofCrease), true)[0], battens.Parent);
                List<double> laths = battens.Solids.Cast<Torvolio.CySolid.Solid>().Select(l => ((Torvolio.CyNcStruct.Lib3D.RayXYZ)l.Tag).Org.y).OrderBy(y => y).ToList();
                Assert.True(laths.Count > 10, laths.Count.ToString());
                Assert.All(laths.Skip(3).Zip(laths.Skip(2), (upper, lower) => upper - lower).Take(laths.Count - 5), gap => Assert.Equal(0.33, gap, 2));
                window.InvokeToolClickEvent("Undo");
                Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false));
                Assert.Empty(CyApp.ActiveDocument.FindBaseObjectsByType<BeamBattens>(false));
            });
        }

        /// <summary>Battens of a single surface at a fixed lath distance: a lath count of 2 typed (no gap between the first
        /// and the last lath) is not taken, so the front surface's battens keep a finite fixed lath distance. (It was
        /// taken: the division length over 0 gaps gave an infinite fixed lath distance.)</summary>
        [Fact]
        public void ALathCountOfTwoTypedForTheBattensKeepsAFiniteLathDistance()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window);
                Entry(window, "InsertBattens", "BattensSingleSurfaces");
                ProgramWindow.Answering(form =>
                {
                    ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "chkWithBattens").Checked = true;
                    Type(form, "numNumBricks", 2);
                    // the count is taken when the user leaves the whole field
                    typeof(Control).GetMethod("OnLeave", BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(EventArgs) }, null)
                        .Invoke(ProgramWindow.AllControls(form).First(c => c.Name == "numNumBricks"), new object[] { EventArgs.Empty });
                    return ProgramWindow.Confirm(form);
                }, () => ClickAt(5.5, 1.5));
                var front = (FenviVan.MelvaTix.IxreTia.Crease)((RoofSection)roof.ShapeProps.RoofSections[0]).RoofCreases[0];
                Assert.False(double.IsInfinity(front.Battens.FixLathingDistance), front.Battens.FixLathingDistance.ToString());
            });
        }

        /// <summary>Beams spread evenly over a field at an approximate spacing: a field whose beam axes lie 3 m apart (beams
        /// 0.5 m wide, fixed at both ends, from 0 to 3.5) at a spacing of 0.75 m gets its five beams 0.75 m apart. (It got
        /// six beams 0.6 m apart: a field that is an exact multiple of the spacing got one gap too many.)</summary>
        [Fact]
        public void BeamsSpreadAtASpacingThatFitsTheFieldExactlyLieThatSpacingApart()
        {
            var divider = new ParamDivideVariable { mStartPos = 0, mEndPos = 3.5, mBeamWidth = 0.5, mBeamWidthLeft = 0.5, mBeamWidthRight = 0.5, mAboutAxisMeasure = 0.75 };
            List<double> axes = divider.GetAxisDists().Select(axis => axis.Value).ToList();
            Assert.Equal(new[] { 0.25, 1.0, 1.75, 2.5, 3.25 }, axes.Select(axis => Math.Round(axis, 9)));
            Assert.Equal(0.75, divider.AxisMeasure, 9);
        }

        /// <summary>Hall purlins of all surfaces: the roof picked and "With hall purlins" ticked, OK puts the hall purlins
        /// of every surface of the roof into the document; Undo takes them away and keeps the roof.</summary>
        [Fact]
        public void HallPurlinsOfAllSurfacesArePlacedAndUndoTakesThemAway()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Entry(window, "InsertHallPur", "HallPurAllSurfaces");
                ProgramWindow.Answering(form =>
                {
                    ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "ckWithHallPurlins").Checked = true;
                    return ProgramWindow.Confirm(form);
                }, () => ClickAt(5.5, 1.5));
                Assert.Equal(4, CyApp.ActiveDocument.FindBaseObjectsByType<BeamCouplingPurlinArea>(false).Count);
                window.InvokeToolClickEvent("Undo");
                Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false));
                Assert.Empty(CyApp.ActiveDocument.FindBaseObjectsByType<BeamCouplingPurlinArea>(false));
            });
        }

        /// <summary>Hall purlins of all surfaces of a hipped roof drawn with its rafters, then Undo: the plan draws each of the
        /// roof's rafters and purlins that the model holds, as before. (It drew only the roof's outline.)</summary>
        [Fact]
        public void ThePlanDrawsTheRoofsTimbersAfterUndoOfHallPurlinsOfAllSurfaces()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window, true);
                Func<List<string>> drawn = () =>
                {
                    var plan = ((ViewMan2D)CyApp.ActiveView.ViewMap.ViewMan).ObjectV2DDictionary;
                    BaseRoofShape roof = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false).Cast<BaseRoofShape>());
                    return roof.FindChildren(null, true).OfType<BaseObject>().Where(b => b is BeamRafter || b is BeamPurlin)
                        .Select(b => b.GetType().Name + (plan[b] != null && plan[b].Cast<Torvolio.CyCore.V2D.V2DObject>().Any(v => v.Visible))).ToList();
                };
                List<string> before = drawn();
                Assert.Contains("BeamRafterTrue", before);
                Entry(window, "InsertHallPur", "HallPurAllSurfaces");
                ProgramWindow.Answering(form =>
                {
                    ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "ckWithHallPurlins").Checked = true;
                    return ProgramWindow.Confirm(form);
                }, () => ClickAt(5.5, 1.5));
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(before, drawn());
            });
        }

        /// <summary>Whether the active plan draws the object: it holds a visible line of it.</summary>
        static bool Drawn(BaseObject element)
        {
            var plan = ((ViewMan2D)CyApp.ActiveView.ViewMap.ViewMan).ObjectV2DDictionary;
            return plan.ContainsKey(element) && plan[element].Cast<Torvolio.CyCore.V2D.V2DObject>().Any(v => v.Visible);
        }

        /// <summary>Roof verges on the front surface, clicked as in <see cref="AVergeIsPlacedOnThePickedSurface"/>; returns the
        /// verges the document holds.</summary>
        static List<BaseObject> Verges(Torvolio.ZenlaFen.MDIParent window)
        {
            Entry(window, "InsertRoofVerges", "howRoofVerges");
            foreach (double[] at in new[] { new[] { 5.5, 1.5 }, new[] { 3.0, 1 }, new[] { 8.0, 1 }, new[] { 8.0, 0.5 }, new[] { 8.0, -1 } })
                ClickAt(at[0], at[1]);
            return CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofDragg>(false).Cast<BaseObject>().ToList();
        }

        /// <summary>Battens of the front surface: "With battens" ticked in their dialog, OK.</summary>
        static void Battens(Torvolio.ZenlaFen.MDIParent window)
        {
            Entry(window, "InsertBattens", "BattensSingleSurfaces");
            ProgramWindow.Answering(form =>
            {
                ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "chkWithBattens").Checked = true;
                return ProgramWindow.Confirm(form);
            }, () => ClickAt(5.5, 1.5));
        }

        /// <summary>A roof hole cut into the front surface and a verge on it, then battens of the front surface, then Undo: the
        /// plan draws the hole and the verge again. (The roof Undo put back built its battens, not its holes and verges, which
        /// draw nothing without their solids.)</summary>
        [Fact]
        public void ThePlanDrawsTheRoofHoleAndVergeAfterUndoOfBattens()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Entry(window, "InsertRoofHole", "howRoofHoleRect");
                ClickAt(5.5, 1.5);
                ProgramWindow.Point(5, 1);
                ProgramWindow.Point(6, 2);
                Func<RoofOpening> hole = () => Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<RoofOpening>(false).Cast<RoofOpening>());
                Assert.True(Drawn(hole()), "the hole");
                Assert.NotEmpty(Verges(window));
                Battens(window);
                window.InvokeToolClickEvent("Undo");
                Assert.True(Drawn(hole()), "the hole after Undo");
                Assert.All(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofDragg>(false).Cast<BaseObject>(), v => Assert.True(Drawn(v), "a verge after Undo"));
            });
        }

        /// <summary>Battens of the front surface and a verge on it: the plan draws both from their OK on, as it draws the
        /// roof's timbers. (Nothing of either was drawn.)</summary>
        [Fact]
        public void ThePlanDrawsBattensAndVerges()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Battens(window);
                Assert.True(Drawn(Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BeamBattens>(false).Cast<BeamBattens>())), "the battens");
                List<BaseObject> verges = Verges(window);
                Assert.NotEmpty(verges);
                Assert.All(verges, v => Assert.True(Drawn(v), "a verge"));
            });
        }

        /// <summary>The front surface's plane in the world (its surface raised to the roof's level); a bar on it lies within
        /// its height (0.2 m) of the plane.</summary>
        static Plane FrontPlane(BaseRoofShape roof)
        {
            var front = (BaseRoofCrease)roof.FindChildren(typeof(BaseRoofCrease), true)[0];
            var surface = new Torvolio.CyMath.Geo3D.Poly3(((BaseRoofSurface)front.FindChildren(typeof(BaseRoofSurface), false)[0]).RoofSurface);
            surface.Translate(0, 0, roof.GetLevelZ());
            return surface.GetPolygonPlane();
        }

        /// <summary>The edge of the single bar element along its length (its first page's first ray).</summary>
        static Torvolio.CyNcStruct.Lib3D.RayXYZ BarEdge()
        {
            return new Torvolio.CyNcStruct.Lib3D.NcPage(Assert.Single(Bars()).Bough, Torvolio.CyNcStruct.eRefPageTyp.Auto, true).GetRay(0, 0);
        }

        /// <summary>Bar element in a plane from two points: the front surface (45 degrees) picked, the clicks at (3, 1) and
        /// (8, 1.5) give a bar on that surface from the first click to the second.</summary>
        [Fact]
        public void ABarElementInAPlaneLiesOnThePickedSurface()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window);
                Entry(window, "InsertBarElements", "howBarElePlane2P");
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => { ClickAt(5.5, 1.5); ClickAt(3, 1); ClickAt(8, 1.5); });
                var edge = BarEdge();
                Plane plane = FrontPlane(roof);
                foreach (Vector3 end in new[] { edge.Org, edge.End })
                    Assert.True(plane.Project(end).GetDistanceTo(end) < 0.25, end + " " + plane.Project(end));
                Assert.Equal(3, edge.Org.x, 0);
                Assert.Equal(8, edge.End.x, 0);
            });
        }

        /// <summary>Plumb rafter: the front surface picked, a click at (2, 0) puts a rafter on the surface that runs straight up
        /// its slope from the eaves (below y 0, the roof's overhang) to the hip (near y 2).</summary>
        [Fact]
        public void APlumbRafterRunsUpThePickedSurfaceFromTheEavesToTheHip()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window);
                Entry(window, "InsertBarElements", "howRafterPlumb");
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => { ClickAt(5.5, 1.5); ClickAt(2, 0); ClickAt(2, 3); });
                var edge = BarEdge();
                Plane plane = FrontPlane(roof);
                foreach (Vector3 end in new[] { edge.Org, edge.End })
                    Assert.True(plane.Project(end).GetDistanceTo(end) < 0.25, end + " " + plane.Project(end));
                Assert.Equal(edge.Org.x, edge.End.x, 6);
                Assert.True(Math.Min(edge.Org.y, edge.End.y) < 0 && Math.Max(edge.Org.y, edge.End.y) > 1.5, edge.Org + " " + edge.End);
            });
        }

        /// <summary>Bar element in a plane from two points, placed at its bottom (as the tool starts) with no height above
        /// the reference plane: the bar lies on the picked front surface, its solid from the plane up to its height along
        /// the plane's normal. (It lay half its height above the plane: the tool raises its axis by its height, the
        /// bar's solid was centred on the axis.)</summary>
        [Fact]
        public void ABarElementPlacedAtItsBottomLiesOnThePickedSurface()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window);
                Entry(window, "InsertBarElements", "howBarElePlane2P");
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => { ClickAt(5.5, 1.5); ClickAt(3, 1); ClickAt(8, 1.5); });
                var bar = Assert.Single(Bars());
                Plane plane = FrontPlane(roof);
                List<double> above = bar.Solids.Cast<Torvolio.CySolid.Solid>().SelectMany(s => s.FacesPolys().Cast<Torvolio.CyMath.Geo3D.Poly3Ex>())
                    .SelectMany(f => f.Contours.Cast<Torvolio.CyMath.Geo3D.Poly3>()).SelectMany(p => p.Points.Cast<Vector3>()).Select(plane.GetDistance).ToList();
                Assert.Equal(0, above.Min(), 6);
                Assert.Equal(bar.BarProperties.Height, above.Max(), 6);
            });
        }

        /// <summary>Hall purlins of a single surface: the front surface picked, "With hall purlins" ticked, OK: the roof holds
        /// the hall purlins its area lays, each with its solid along the eaves (across the rafters), they are drawn in the plan and the roof's timber list
        /// has them. (The area was left without purlins.)</summary>
        [Fact]
        public void HallPurlinsOfThePickedSurfaceAreInTheRoofItsPlanAndItsTimberList()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Entry(window, "InsertHallPur", "HallPurSingleSurfaces");
                ProgramWindow.Answering(form =>
                {
                    ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "ckWithHallPurlins").Checked = true;
                    return ProgramWindow.Confirm(form);
                }, () => ClickAt(5.5, 1.5));
                BaseRoofShape roof = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false).Cast<BaseRoofShape>());
                BeamCouplingPurlinArea area = Assert.Single(roof.FindChildren(typeof(BeamCouplingPurlinArea), true).Cast<BeamCouplingPurlinArea>());
                List<BeamCouplingPurlin> purlins = area.Children.OfType<BeamCouplingPurlin>().ToList();
                Assert.Equal(area.GetBeams().Count, purlins.Count);
                foreach (BeamCouplingPurlin purlin in purlins)
                {
                    List<Vector3> points = purlin.Solids.Cast<Torvolio.CySolid.Solid>().SelectMany(s => s.FacesPolys().Cast<Torvolio.CyMath.Geo3D.Poly3Ex>())
                        .SelectMany(f => f.Contours.Cast<Torvolio.CyMath.Geo3D.Poly3>()).SelectMany(q => q.Points.Cast<Vector3>()).ToList();
                    Assert.True(points.Max(q => q.x) - points.Min(q => q.x) > 3 * (points.Max(q => q.y) - points.Min(q => q.y)), "a hall purlin runs along the eaves");
                }
                var drawn = ((ViewMan2D)CyApp.ActiveView.ViewMap.ViewMan).ObjectV2DDictionary;
                Assert.All(purlins, p => Assert.True(drawn.ContainsKey(p)));
                var structure = roof.CreateRoofStructureTree();
                structure.CreateSolids(null);
                Assert.Equal(purlins.Count, new TimberList(structure).Create().Cast<TimberPart>().Where(p => p.NodeRef.Name == purlins[0].Bough.Name).Sum(p => p.Cnt));
            });
        }

        /// <summary>Battens of the front surface, then battens of all surfaces, then Undo: the front surface's battens are as
        /// before, their laths clipped to the roof. (The copy that Undo brought back had no laths.)</summary>
        [Fact]
        public void UndoOfBattensOfAllSurfacesGivesTheFrontSurfacesBattensBack()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window);
                Action<string> battens = how =>
                {
                    Entry(window, "InsertBattens", how);
                    ProgramWindow.Answering(form =>
                    {
                        ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "chkWithBattens").Checked = true;
                        return ProgramWindow.Confirm(form);
                    }, () => ClickAt(5.5, 1.5));
                };
                Func<List<string>> laths = () => Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BeamBattens>(false).Cast<BeamBattens>()).Solids
                    .Cast<Torvolio.CySolid.Solid>().Select(l => ((Torvolio.CyNcStruct.Lib3D.RayXYZ)l.Tag).Org + " " + ((Torvolio.CyNcStruct.Lib3D.RayXYZ)l.Tag).End).ToList();
                battens("BattensSingleSurfaces");
                List<string> before = laths();
                battens("BattensAllSurfaces");
                Assert.True(CyApp.ActiveDocument.FindBaseObjectsByType<BeamBattens>(false).Count > 1);
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(before, laths());
            });
        }
    }
}
