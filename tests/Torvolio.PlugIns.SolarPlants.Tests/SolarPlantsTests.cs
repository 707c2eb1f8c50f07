using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat;
using Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed;
using Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SolarPlants.Tests
{
    public class SolarPlantsTests
    {
        const string RoofCategory = "be556621-0999-4459-87d1-b2b834912d68", OnRoof = "4d4e054d-7c30-5d4a-ad9a-2b0dd9ee38e3",
            OnRoofHow = "721a0c2f-11dc-5993-8c87-b5aeca32d2fe", Evaluation = "500023ba-d15b-4f2d-a097-b9cb6f473520",
            SolarCategory = "ce8dd134-87eb-5c2f-92a7-af3b8f2c0a30", AreaRectangle = "fd0c97b8-e599-5d2e-bfa8-6774bba6e7fb",
            GridStandard = "6b909ab9-db41-5f31-9957-c216388b8e15", InsertRoof = "56c000f1-aa5e-424f-8d23-2e0c7e879532",
            AreaHole = "0c05e636-b4d3-51d2-bea0-74d8d184e08d", AreaHoleRectangle = "2cfe7b78-dd29-5130-9b94-9e07bec5e206",
            PlantHole = "03e97c3a-3815-53d5-9d7a-8a937acfe958", PlantHoleRectangle = "f05a8b40-e44f-5cb0-a6dc-b7041a0f6f4b",
            RemoveModule = "78d5d5a5-5779-5ad4-8dbe-fb84c22d8fdd";

        /// <summary>The mouse moved to a point of the plan in the view and clicked there, as a user does.</summary>
        static void ClickAt(View2D view, double x, double y)
        {
            ViewMap2D map = (ViewMap2D)view.ViewMap;
            System.Drawing.Point p = map.ViewManCtoDC(map.WCtoViewManG(new Vector3(x, y, 0)));
            ProgramWindow.Mouse(view, "MouseMove", p.X, p.Y, MouseButtons.None);
            ProgramWindow.Click(view, p.X, p.Y);
        }

        /// <summary>The value a yield dialog shows in the numeric field of the given name.</summary>
        static string Shown(Form form, string field)
        {
            Control editor = ProgramWindow.AllControls(form).Single(c => c.Name == field);
            return ProgramWindow.AllControls(editor).OfType<TextBox>().Single().Text;
        }

        /// <summary>On a new document's hipped roof over a 10 m x 8 m plan (the roof category's "Insert roof shape", its
        /// rectangle), the user opens the "On roof" drop-down of the roof category and picks its entry; the tool started
        /// places nothing beside the roof and fills the roof surface the user clicks with solar modules (the default
        /// module of the module articles, 300 Wp); the evaluation tool then shows their number, their peak power and
        /// the energy a year the code computes for them.</summary>
        [Fact]
        public void OnRoofToolPlacesModulesOnTheRoofAndTheirYieldIsShown()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocumentWithRoof(window);
                window.InvokeToolClickEvent(OnRoof);
                window.InvokeToolClickEvent(OnRoofHow);
                // a click beside the roof places nothing, and the tool goes on
                Assert.Equal(Tool.Result.Nothing, ProgramWindow.Point(20, 20));
                Assert.Empty(doc.FindBaseObjectsByType<BaseSolarPlant>(false, null));
                Assert.Equal(Tool.Result.Ok, ProgramWindow.Point(5, 1.5));

                BaseSolarPlant plant = Assert.Single(doc.FindBaseObjectsByType<BaseSolarPlant>(false, null));
                int count = plant.PlantProps.GetNumberOfModules();
                Assert.True(count > 0);
                string modules = null, peak = null, energy = null;
                ProgramWindow.Answering(form =>
                {
                    modules = Shown(form, "numNumberOfModules");
                    peak = Shown(form, "numSumPeakPower");
                    energy = Shown(form, "numEnergyPerYear");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent(Evaluation));
                Assert.Equal(count.ToString(), modules);
                Assert.Equal((count * 300.0).ToString("0.00"), peak);
                Assert.True(double.Parse(energy) > 0);
            });
        }

        /// <summary>Modules placed on the roof ("On roof"): the mouse left to rest over them in the plan shows the plant's
        /// tooltip with its mounting result, each count on a line of its own: the roof hooks, clamps and modules the
        /// plant has, and their peak power (300 Wp each) in kWp. Nothing showed it, and the plant's tooltip stopped at a
        /// missing default (NullReferenceException).</summary>
        [Fact]
        public void TheMouseRestingOverAPlantShowsItsMountingNumbers()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocumentWithRoof(window);
                View2D view = (View2D)window.ActiveMdiChild;
                window.InvokeToolClickEvent(OnRoof);
                window.InvokeToolClickEvent(OnRoofHow);
                ProgramWindow.Point(5, 1.5);
                ProgramWindow.Key(view, Keys.Escape);
                BaseSolarPlant plant = Assert.Single(doc.FindBaseObjectsByType<BaseSolarPlant>(false, null));
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                // between two rafters of the roof
                System.Drawing.Point p = map.ViewManCtoDC(map.WCtoViewManG(new Vector3(5, 1.5, 0)));
                string tip = ProgramWindow.Rest(view, p.X + 20, p.Y);
                Assert.True(tip != null, "no tooltip shown");
                int modules = plant.PlantProps.GetNumberOfModules();
                Assert.Contains(Environment.NewLine + "Modules: " + modules + Environment.NewLine, tip);
                Assert.Contains("Roof hooks: " + plant.PlantProps.MountingResult.AnchorPositions.Count, tip);
                Assert.Contains("Peak power: " + (modules * 0.3).ToString("0.##") + " kWp", tip);
            });
        }

        /// <summary>A plant of modules on each of the hipped roof's four surfaces ("On roof", a click on each): the east and
        /// west hips have the same slope, module and azimuth, so the evaluation takes them as one section; it shows the
        /// modules of all four plants and their peak power (the second of the two plants added 1 module, not its own).</summary>
        [Fact]
        public void EvaluationCountsTheModulesOfEachPlant()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocumentWithRoof(window);
                View2D view = (View2D)window.ActiveMdiChild;
                window.InvokeToolClickEvent(OnRoof);
                window.InvokeToolClickEvent(OnRoofHow);
                foreach (double[] p in new[] { new[] { 5, 1.5 }, new[] { 5, 6.5 }, new[] { 1, 4.0 }, new[] { 9, 4.0 } })
                    ClickAt(view, p[0], p[1]);
                doc.ToolStack.AbortAllTools();
                List<BaseSolarPlant> plants = doc.FindBaseObjectsByType<BaseSolarPlant>(false, null).Cast<BaseSolarPlant>().ToList();
                Assert.Equal(4, plants.Count);
                Assert.All(plants, p => Assert.True(p.PlantProps.GetNumberOfModules() > 1));
                int count = plants.Sum(p => p.PlantProps.GetNumberOfModules());

                string modules = null, peak = null;
                ProgramWindow.Answering(form =>
                {
                    modules = Shown(form, "numNumberOfModules");
                    peak = Shown(form, "numSumPeakPower");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent(Evaluation));
                Assert.Equal(count.ToString(), modules);
                Assert.Equal((count * 300.0).ToString("0.00"), peak);
            });
        }

        /// <summary>Modules on a roof surface (the "On roof" entry); the roof plant hole drop-down's rectangle entry (the
        /// plant chosen by a click on it, then two corners): a click beside the roof chooses nothing and the chooser goes
        /// on; the corners (4, 1) and (6, 2.5) cut a hole into the plant, and the grid loses the modules the hole covers,
        /// keeping others.</summary>
        [Fact]
        public void HoleRectangleOnARoofPlantTakesAwayTheModulesItCovers()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = NewDocumentWithRoof(window);
                View2D view = (View2D)window.ActiveMdiChild;
                window.InvokeToolClickEvent(OnRoof);
                window.InvokeToolClickEvent(OnRoofHow);
                ProgramWindow.Point(5, 1.5);
                doc.ToolStack.AbortAllTools();
                BaseSolarPlant plant = Assert.Single(doc.FindBaseObjectsByType<BaseSolarPlant>(false, null));
                int modules = plant.PlantProps.GetNumberOfModules();

                window.InvokeToolClickEvent(PlantHole);
                window.InvokeToolClickEvent(PlantHoleRectangle);
                ClickAt(view, 20, 20);
                Assert.IsType<ToolChooseObject>(doc.ToolStack.Peek());
                ClickAt(view, 5, 1.5);
                ClickAt(view, 4, 1);
                ClickAt(view, 6, 2.5);

                Assert.Single(plant.UserPlantHoles);
                Assert.InRange(plant.PlantProps.GetNumberOfModules(), 1, modules - 1);
            });
        }

        /// <summary>Modules on a roof ("On roof") laid on vertical rails along the rafters with horizontal cross rails (a
        /// profile system with both profiles) and at most 2 m between anchor rafters: every second rafter carries
        /// anchors, and the gap of the middle ones (2 m in the layout's rafter positions) becomes the anchor spacing along
        /// the vertical rails and sets the horizontal overhang to a quarter of it (they stayed at 1 m and 0.2 m).</summary>
        [Fact]
        public void CrossRailsOnTheRaftersTakeTheirSpacingFromTheAnchorRafters()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".profile");
            Assert.True(new ProfileWriter().Write(new Profile2(new Poly2(new BBox2(0, 0, 0.04, 0.04))), file));
            RoofMountingProfileSystem system = null;
            MountingProfileItem h = new MountingProfileItem("h") { ItemFile = file }, v = new MountingProfileItem("v") { ItemFile = file };
            try
            {
                ProgramWindow.Run(window =>
                {
                    Document doc = NewDocumentWithRoof(window);
                    window.InvokeToolClickEvent(OnRoof);
                    window.InvokeToolClickEvent(OnRoofHow);
                    ProgramWindow.Point(5, 1.5);
                    doc.ToolStack.AbortAllTools();
                    BaseSolarPlant plant = Assert.Single(doc.FindBaseObjectsByType<BaseSolarPlant>(false, null));
                    RoofMountingProfileSystemProperties props = (RoofMountingProfileSystemProperties)plant.ExtendedProps;
                    system = (RoofMountingProfileSystem)props.MountingSystem;
                    system.HorizontalProfiles.Add(h);
                    system.VerticalProfiles.Add(v);
                    props.ProfileDirection = MountingDirection.Vertical;
                    props.CrossProfileDirection = MountingDirection.Horizontal;
                    plant.PlantProps.MountingData.MaxAnchorDistanceHori = 2;
                    plant.Rebuild();

                    Assert.NotEmpty(plant.PlantProps.MountingResult.ProfileAxesH);
                    Assert.Equal(2, plant.PlantProps.MountingData.MaxAnchorDistanceVert, 6);
                    Assert.Equal(0.5, plant.PlantProps.MountingData.MaxExtensionHori, 6);
                });
            }
            finally
            {
                system?.HorizontalProfiles.Remove(h);
                system?.VerticalProfiles.Remove(v);
                File.Delete(file);
            }
        }

        /// <summary>A new document with a hipped roof over a 10 m x 8 m plan (the roof category's "Insert roof shape", its
        /// rectangle).</summary>
        static Document NewDocumentWithRoof(MDIParent window)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            // building elements are drawn in a plan view (the new document's own view is a thermal bridge detail)
            window.InvokeToolClickEvent("New2DView");
            window.InvokeToolClickEvent(RoofCategory);
            window.InvokeToolClickEvent(InsertRoof);
            Assert.Equal(Tool.Result.GoOn, ProgramWindow.Point(0, 0));
            ProgramWindow.Answering("OK", () => Assert.Equal(Tool.Result.Finished, ProgramWindow.Point(10, 8)));
            return CyApp.ActiveDocument;
        }

        /// <summary>Modules on a roof; in the evaluation dialog the user chooses its parameters page: the regional
        /// yield shows 1100 kWh/kWp, the German feed-in tariff of the solar configuration is chosen. A word typed in
        /// the yield field (Tab to leave it) keeps 1100; 550 typed halves the energy a year on the results page, and
        /// the reimbursement a year is that energy at the tariff's first level (0.127 EUR/kWh up to 10 kWp).</summary>
        [Fact]
        public void ParametersPageTakesTheRegionalYieldIntoTheResults()
        {
            ProgramWindow.Run(window =>
            {
                NewDocumentWithRoof(window);
                window.InvokeToolClickEvent(OnRoof);
                window.InvokeToolClickEvent(OnRoofHow);
                ProgramWindow.Point(5, 1.5);
                string[] yield = null, word = null;
                string locale = null, energyBefore = null, energyAfter = null, reimbursement = null;
                ProgramWindow.Answering(form =>
                {
                    energyBefore = Shown(form, "numEnergyPerYear");
                    CyDialogPageContainer pages = ProgramWindow.AllControls(form).OfType<CyDialogPageContainer>().Single();
                    CyPageNode results = pages.SelectedPageNode;
                    pages.SelectedPageNode = pages.PageNodes.Cast<CyPageNode>().Single(n => n.DialogPage is SolarResultParameterPage);
                    Control editor = ProgramWindow.AllControls(form).Single(c => c.Name == "numRegionalSolarYield");
                    TextBox field = ProgramWindow.AllControls(editor).OfType<TextBox>().Single();
                    Func<string[]> shown = () => new[] { field.Text, ProgramWindow.AllControls(editor).Single(c => c.Name == "lblUnit").Text };
                    yield = shown();
                    locale = ProgramWindow.AllControls(form).Single(c => c.Name == "cboLocale").Text;
                    foreach (string typed in new[] { "abc", "550" })
                    {
                        field.Focus();
                        field.Text = typed;
                        ProgramWindow.Key(field, Keys.Tab);
                        word = word ?? shown();
                    }
                    pages.SelectedPageNode = results;
                    energyAfter = Shown(form, "numEnergyPerYear");
                    reimbursement = Shown(form, "numReimbursementPerYear");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent(Evaluation));

                Assert.Equal(new[] { "1100", "kWh/kWp" }, yield);
                Assert.Equal("Germany", locale);
                Assert.Equal(yield, word);
                Assert.Equal(double.Parse(energyBefore) / 2, double.Parse(energyAfter), 2);
                Assert.Equal(double.Parse(energyAfter) / 1000 * 0.127, double.Parse(reimbursement), 2);
            });
        }

        /// <summary>Modules on a roof; in the evaluation dialog the user ticks the results page's widget box: the widget's
        /// heading names its value (it read "Text"); the box is unticked again; the self consumption's labels stand beside
        /// their fields ("Actual price of power" stood below its field). On the parameters page each rate and each
        /// limit of the reimbursement table stands in order beside its label (the limits had none, the rates read Level1,
        /// Level3, Level2) and Tab goes down them (it went from Limit 1 to Limit 3), each label of the yield and losses
        /// stands beside its field or is a note across its group that does not read its own name ("Yield unit" and
        /// "Common losses description" stood beside nothing), the map button's label says what it gives (it read "Solar
        /// yield button") and no unit is cut ("kWh/kWp" showed "kWh/").</summary>
        [Fact]
        public void TheWidgetAndTheParametersPageNameEachValueBesideIt()
        {
            ProgramWindow.Run(window =>
            {
                NewDocumentWithRoof(window);
                window.InvokeToolClickEvent(OnRoof);
                window.InvokeToolClickEvent(OnRoofHow);
                ProgramWindow.Point(5, 1.5);
                string heading = null, mapLabel = null;
                List<string> order = null, tabbed = new List<string>(), unlabelled = new List<string>();
                ProgramWindow.Answering(form =>
                {
                    CheckBox widget = (CheckBox)ProgramWindow.AllControls(form).Single(c => c.Name == "chkShowSolarWidget");
                    widget.Checked = true;
                    heading = ProgramWindow.AllControls(System.Windows.Forms.Application.OpenForms.OfType<SolarWidget>().Single()).Single(c => c.Name == "lblText").Text;
                    // (unticked again: the widget shown makes yield data in every new document)
                    widget.Checked = false;
                    unlabelled.AddRange(Unlabelled(ProgramWindow.AllControls(form).Single(c => c.Name == "grpSelfConsumption")));
                    CyDialogPageContainer pages = ProgramWindow.AllControls(form).OfType<CyDialogPageContainer>().Single();
                    pages.SelectedPageNode = pages.PageNodes.Cast<CyPageNode>().Single(n => n.DialogPage is SolarResultParameterPage);
                    Control table = ProgramWindow.AllControls(form).Single(c => c.Name == "paramsPanel").Controls[0];
                    order = table.Controls.OfType<CyGUI.Controls.NumericEditor>().OrderBy(c => c.Top).Select(c => c.Name).ToList();
                    // Tab pressed in the first rate's field goes down the rows
                    ProgramWindow.AllControls(table.Controls["numLevel1"]).OfType<TextBox>().Single().Select();
                    for (Control focused = form; tabbed.Count < 8; focused = form)
                    {
                        while (focused is ContainerControl container && container.ActiveControl != null)
                            focused = container.ActiveControl;
                        tabbed.Add(focused.Parent.Name);
                        ProgramWindow.Key(focused, Keys.Tab);
                    }
                    mapLabel = ProgramWindow.AllControls(form).Single(c => c.Name == "lblSolarYieldButton").Text;
                    // the units shown beside the fields are not cut
                    unlabelled.AddRange(ProgramWindow.AllControls(form).OfType<Label>().Where(l => l.Visible && l.Name == "lblUnit"
                        && l.PreferredWidth > Math.Min(l.Width, l.Parent.Parent.Width - l.Parent.Left)).Select(l => l.Parent.Parent.Name + " '" + l.Text + "'"));
                    foreach (Control group in new[] { table }.Concat(ProgramWindow.AllControls(form).Where(c => c.Name == "grpYield" || c.Name == "grpSystemLosses")))
                        unlabelled.AddRange(Unlabelled(group));
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent(Evaluation));

                Assert.Equal("Energy yield per year", heading);
                Assert.Equal(Enumerable.Range(1, 4).SelectMany(i => new[] { "numLevel" + i, "numBoundary" + i }), order);
                Assert.Equal(order, tabbed);
                Assert.Equal("Yield from map", mapLabel);
                Assert.Empty(unlabelled);
            });
        }

        /// <summary>The labels of a group that stand beside no field of their row and are no note across the group, or that
        /// read their own name; and the fields that have no label beside them.</summary>
        static IEnumerable<string> Unlabelled(Control group)
        {
            List<Control> shown = group.Controls.Cast<Control>().Where(c => c.Visible).ToList();
            Func<Control, Control, bool> beside = (label, field) => label.Right <= field.Left && label.Top < field.Bottom && label.Bottom > field.Top;
            foreach (Label label in shown.OfType<Label>())
                if (!shown.Any(f => !(f is Label) && beside(label, f))
                    && (label.Width < group.Width / 2 || label.Text.Replace(" ", "").ToLower() == label.Name.Substring(3).ToLower()))
                    yield return label.Name + " '" + label.Text + "'";
            foreach (Control field in shown.Where(c => !(c is Label) && !shown.OfType<Label>().Any(l => beside(l, c))))
                yield return field.Name;
        }

        /// <summary>On a flat roof in the plan view: the solar category's area drop-down, its rectangle entry (the
        /// plane first, then two corners clicked) places a solar area of about 10 m x 6 m; the module grid
        /// drop-down's single row entry (a click beside the area chooses nothing, a click on its edge chooses it, the
        /// area's dialog is confirmed with a module slope and distance typed, which the area takes, a click sets the
        /// grid's origin) lays modules on it; the evaluation tool shows
        /// their number, their peak power and the energy a year the code computes.</summary>
        [Fact]
        public void FlatRoofAreaGetsAModuleGridAndItsYieldIsShown()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = CyApp.ActiveDocument;
                window.InvokeToolClickEvent("New2DView");
                View2D view = (View2D)window.ActiveMdiChild;
                for (int i = 0; i < 6; i++)
                    window.InvokeToolClickEvent("ZoomOut");

                window.InvokeToolClickEvent(SolarCategory);
                window.InvokeToolClickEvent(AreaRectangle);
                ClickAt(view, 3, 3);
                ClickAt(view, 3, 3);
                ClickAt(view, 13, 9);
                BaseSolarArea area = Assert.Single(doc.FindBaseObjectsByType<BaseSolarArea>(false, null));
                Assert.InRange(area.Props.Contour.Contours[0].Area, 58.0, 62.0);

                window.InvokeToolClickEvent(GridStandard);
                ClickAt(view, 20, 20);
                Assert.IsType<ToolChooseObject>(doc.ToolStack.Peek());
                ClickAt(view, 6, area.Props.Contour.Contours[0].GetBBox().min.y);
                // the module slope and distance typed on the area's dialog reach the area
                List<string> dialogs = ProgramWindow.Answering(form =>
                {
                    foreach (var typed in new[] { Tuple.Create("numModuleSlope", "15"), Tuple.Create("numDistanceBetween", "0.08") })
                    {
                        TextBoxBase box = ProgramWindow.AllControls(ProgramWindow.AllControls(form).OfType<Torvolio.CyGUI.Controls.NumericEditor>()
                            .Single(c => c.Name == typed.Item1)).OfType<TextBoxBase>().First();
                        box.Focus();
                        box.Text = typed.Item2;
                    }
                    Button ok = ProgramWindow.Confirm(form);
                    ok.Focus();
                    return ok;
                }, () => ClickAt(view, 3.5, 3.5));
                Assert.Single(dialogs);
                Assert.Null(doc.ToolStack.Peek());
                GenericFlatProperties grid = (GenericFlatProperties)area.Properties.GetTypedObject(typeof(GenericFlatProperties));
                Assert.Equal(15, grid.ModuleSlope, 6);
                Assert.Equal(0.08, grid.ModuleDistance, 6);

                int count = area.Props.Grid.ModuleCntCommon;
                Assert.True(count > 0);
                string modules = null, peak = null, energy = null;
                ProgramWindow.Answering(form =>
                {
                    modules = Shown(form, "numNumberOfModules");
                    peak = Shown(form, "numSumPeakPower");
                    energy = Shown(form, "numEnergyPerYear");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent(Evaluation));
                Assert.Equal(count.ToString(), modules);
                Assert.Equal((count * ((GenericFlatProperties)area.Properties.GetTypedObject(typeof(GenericFlatProperties))).PeakPower).ToString("0.00"), peak);
                Assert.True(double.Parse(energy) > 0);
            });
        }

        /// <summary>The solar category's area rectangle started in a plan view, that view closed while another plan view
        /// of the document stays open, and the area's plane and corners typed as points: the plane is the story's
        /// working plane and the area of about 10 m x 6 m is placed. (With no view left to the tool the typed point
        /// failed on the missing view's plane.)</summary>
        [Fact]
        public void AFlatRoofAreaTakesTypedPointsAfterTheViewItWasStartedInIsClosed()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = CyApp.ActiveDocument;
                window.InvokeToolClickEvent("New2DView");
                window.InvokeToolClickEvent("New2DView");
                View2D view = (View2D)window.ActiveMdiChild;
                window.InvokeToolClickEvent(SolarCategory);
                window.InvokeToolClickEvent(AreaRectangle);
                view.Close();
                Assert.Equal(Tool.Result.JobOverWithResult, ProgramWindow.Point(3, 3));
                ProgramWindow.Point(3, 3);
                ProgramWindow.Point(13, 9);
                BaseSolarArea area = Assert.Single(doc.FindBaseObjectsByType<BaseSolarArea>(false, null));
                Assert.InRange(area.Props.Contour.Contours[0].Area, 58.0, 62.0);
            });
        }

        /// <summary>A flat roof solar area of about 10 m x 6 m with a module grid; the module grid drop-down's remove
        /// entry: a click beside the area takes nothing and the tool goes on; a click on a module in the middle of the
        /// area takes it off, and it stays off when the tool is ended with Escape; Undo gives it back.</summary>
        [Fact]
        public void RemoveModuleToolTakesAModuleOffTheFlatRoofArea()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = CyApp.ActiveDocument;
                window.InvokeToolClickEvent("New2DView");
                View2D view = (View2D)window.ActiveMdiChild;
                for (int i = 0; i < 6; i++)
                    window.InvokeToolClickEvent("ZoomOut");
                window.InvokeToolClickEvent(SolarCategory);
                window.InvokeToolClickEvent(AreaRectangle);
                ClickAt(view, 3, 3);
                ClickAt(view, 3, 3);
                ClickAt(view, 13, 9);
                BaseSolarArea area = Assert.Single(doc.FindBaseObjectsByType<BaseSolarArea>(false, null));
                window.InvokeToolClickEvent(GridStandard);
                ClickAt(view, 6, area.Props.Contour.Contours[0].GetBBox().min.y);
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => ClickAt(view, 3.5, 3.5));
                int modules = area.Props.Grid.ModuleCntCommon;

                window.InvokeToolClickEvent(RemoveModule);
                ClickAt(view, 20, 20);
                Assert.IsType<Flat.Tools.ToolRemoveModule>(doc.ToolStack.Peek());
                Assert.Equal(modules, area.Props.Grid.ModuleCntCommon);
                ClickAt(view, 6, 4);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.Null(doc.ToolStack.Peek());
                Assert.Equal(modules - 1, area.Props.Grid.ModuleCntCommon);

                window.InvokeToolClickEvent("Undo");
                area = Assert.Single(doc.FindBaseObjectsByType<BaseSolarArea>(false, null));
                Assert.Equal(modules, area.Props.Grid.ModuleCntCommon);
            });
        }

        /// <summary>The evaluation tool clicked in the window on a new document: the plug-in, initialized in the
        /// window, computes the document's solar yield and shows it in its dialog (no modules: no energy, no
        /// peak power); confirmed, the empty yield data is not left in the document.</summary>
        [Fact]
        public void EvaluationToolShowsTheComputedYield()
        {
            ProgramWindow.Run(window =>
            {
                Assert.DoesNotContain(CyApp.PlugInHost.LoadErrors, e => e.Contains("Torvolio.PlugIns.SolarPlants.dll ("));
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                string modules = null, energy = null, peak = null;
                List<string> shown = ProgramWindow.Answering(form =>
                {
                    modules = Shown(form, "numNumberOfModules");
                    energy = Shown(form, "numEnergyPerYear");
                    peak = Shown(form, "numSumPeakPower");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent(Evaluation));

                Assert.Single(shown);
                Assert.Equal("0", modules);
                Assert.Equal("0.00", energy);
                Assert.Equal("0.00", peak);
                Assert.Empty(CyApp.ActiveDocument.FoilInternal.BaseObjectList.OfType<BaseSolarData>());
            });
        }

        /// <summary>A flat roof solar area of about 10 m x 6 m with a module grid; the hole drop-down's rectangle entry
        /// (the area chosen on its edge, two corners clicked inside it) cuts a 3 m x 2 m hole out of the area: the
        /// area keeps its outline and gets the hole as a second contour, and the grid loses the modules the hole
        /// covers; Undo gives the area back without the hole.</summary>
        [Fact]
        public void HoleRectangleIsCutOutOfTheFlatRoofArea()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = CyApp.ActiveDocument;
                window.InvokeToolClickEvent("New2DView");
                View2D view = (View2D)window.ActiveMdiChild;
                for (int i = 0; i < 6; i++)
                    window.InvokeToolClickEvent("ZoomOut");
                window.InvokeToolClickEvent(SolarCategory);
                window.InvokeToolClickEvent(AreaRectangle);
                ClickAt(view, 3, 3);
                ClickAt(view, 3, 3);
                ClickAt(view, 13, 9);
                BaseSolarArea area = Assert.Single(doc.FindBaseObjectsByType<BaseSolarArea>(false, null));
                double edge = area.Props.Contour.Contours[0].GetBBox().min.y;
                window.InvokeToolClickEvent(GridStandard);
                ClickAt(view, 6, edge);
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => ClickAt(view, 3.5, 3.5));
                double outline = area.Props.Contour.Contours[0].Area;
                int modules = area.Props.Grid.ModuleCntCommon;

                window.InvokeToolClickEvent(AreaHole);
                window.InvokeToolClickEvent(AreaHoleRectangle);
                ClickAt(view, 6, edge);
                ClickAt(view, 5, 5);
                ClickAt(view, 8, 7);

                Assert.Equal(2, area.Props.Contour.Contours.Count);
                Assert.Equal(outline, area.Props.Contour.Contours[0].Area, 6);
                Assert.InRange(area.Props.Contour.Contours[1].Area, 5.0, 7.0);
                Assert.InRange(area.Props.Grid.ModuleCntCommon, 1, modules - 1);

                doc.ToolStack.AbortAllTools();
                window.InvokeToolClickEvent("Undo");
                area = Assert.Single(doc.FindBaseObjectsByType<BaseSolarArea>(false, null));
                Assert.Single(area.Props.Contour.Contours);
                Assert.Equal(modules, area.Props.Grid.ModuleCntCommon);
            });
        }

        /// <summary>A new document with a flat roof solar area of about 10 m x 6 m (the solar category's area drop-down,
        /// its rectangle entry), in a plan view zoomed out to show it.</summary>
        static BaseSolarArea NewFlatRoofArea(MDIParent window, out View2D view)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            view = (View2D)window.ActiveMdiChild;
            for (int i = 0; i < 6; i++)
                window.InvokeToolClickEvent("ZoomOut");
            window.InvokeToolClickEvent(SolarCategory);
            window.InvokeToolClickEvent(AreaRectangle);
            ClickAt(view, 3, 3);
            ClickAt(view, 3, 3);
            ClickAt(view, 13, 9);
            return Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseSolarArea>(false, null));
        }

        /// <summary>The object written as a document writes it (GetObjectData) and read back by its serialization
        /// constructor.</summary>
        static T ReadBack<T>(T stored) where T : ISerializable
        {
            var context = new StreamingContext(StreamingContextStates.File);
            var info = new SerializationInfo(typeof(T), new FormatterConverter());
            stored.GetObjectData(info, context);
            return (T)Activator.CreateInstance(typeof(T), BindingFlags.NonPublic | BindingFlags.Instance, null, new object[] { info, context }, null);
        }

        /// <summary>On a flat roof area's module grid dialog the user chooses vertical mounting, ticks the stands between
        /// the modules and types a module slope of 12.5°: the grid takes them, with the vertical stand (the mounting box
        /// and the stands box reached nothing). Written and read back as a document does, the grid keeps its slope and
        /// orientation and so its field size (it came back at 20° and horizontal). A back-to-back grid's slope of 12.5°
        /// is read back as 12.5°, not rounded to 12°.</summary>
        [Fact]
        public void MountingAndSlopeSetOnTheGridDialogReachTheGridAndAreReadBack()
        {
            ProgramWindow.Run(window =>
            {
                BaseSolarArea area = NewFlatRoofArea(window, out View2D view);
                window.InvokeToolClickEvent(GridStandard);
                ClickAt(view, 6, area.Props.Contour.Contours[0].GetBBox().min.y);
                ProgramWindow.Answering(form =>
                {
                    ProgramWindow.AllControls(form).OfType<ComboBox>().Single(c => c.Name == "cboMounting").SelectedIndex = 1;
                    ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "cBStandBetweenModul").Checked = true;
                    TextBoxBase box = ProgramWindow.AllControls(ProgramWindow.AllControls(form).OfType<NumericEditor>()
                        .Single(c => c.Name == "numModuleSlope")).OfType<TextBoxBase>().First();
                    box.Focus();
                    box.Text = "12.5";
                    Button ok = ProgramWindow.Confirm(form);
                    ok.Focus();
                    return ok;
                }, () => ClickAt(view, 3.5, 3.5));
                GenericFlatProperties grid = (GenericFlatProperties)area.Properties.GetTypedObject(typeof(GenericFlatProperties));
                Assert.Equal(12.5, grid.ModuleSlope, 6);
                Assert.Equal("VerticalPedestal.cyg", grid.StandFile);
                Assert.True(grid.StandOnTheEnds);

                GenericFlatProperties read = ReadBack(grid);
                read.OnReconstructReferences();
                Assert.Equal(12.5, read.ModuleSlope, 6);
                Assert.Equal(grid.FieldSize.x, read.FieldSize.x, 6);
                Assert.Equal(grid.FieldSize.y, read.FieldSize.y, 6);

                Assert.Equal(12.5, ReadBack(new GenericFlatOpposedProperties { ModuleSlope = 12.5 }).ModuleSlope);
            });
        }

        /// <summary>On a flat roof area's module grid dialog the user picks another module with the module selector (a
        /// module of 350 Wp in a folder of its own): the grid takes that module and its peak power (the pick reached
        /// nothing, and the page then read the power of the module the grid had before).</summary>
        [Fact]
        public void AModulePickedOnTheGridDialogReachesTheGrid()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
            string file = Path.Combine(folder, "Module 350.cyg");
            try
            {
                ProgramWindow.Run(window =>
                {
                    BaseSolarArea area = NewFlatRoofArea(window, out View2D view);
                    ISceneNode module = SceneManager.LoadSceneNode(Path.Combine(Path.GetDirectoryName(typeof(SolarPlantsTests).Assembly.Location),
                        "AEC", "Solar", "Flat", "Solar_vertikal", "SV-235-2.cyg"));
                    module.NonVisualChunks.Add(BaseRoofPanel.WriteRoofPanelChunk(new BaseRoofPanelContour { PeakPower = 350 }));
                    Assert.True(SceneManager.WriteSceneNode(module, file));

                    window.InvokeToolClickEvent(GridStandard);
                    ClickAt(view, 6, area.Props.Contour.Contours[0].GetBBox().min.y);
                    ProgramWindow.Answering(form =>
                    {
                        CatalogFileSelector chooser = ProgramWindow.AllControls(form).OfType<CatalogFileSelector>().Single(c => c.Name == "catalogFileSelector");
                        ProgramWindow.Key(chooser, Keys.F4);
                        // the file as a double-click on it in the drop-down's list sets it (the list here shows no
                        // module: no object loader is registered for its file types)
                        chooser.File = file;
                        return ProgramWindow.Confirm(form);
                    }, () => ClickAt(view, 3.5, 3.5));

                    GenericFlatProperties grid = (GenericFlatProperties)area.Properties.GetTypedObject(typeof(GenericFlatProperties));
                    Assert.Equal(file, Path.GetFullPath(grid.ObjectFile));
                    Assert.Equal(350, grid.PeakPower);
                    Assert.True(area.Props.Grid.ModuleCntCommon > 0);
                });
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
