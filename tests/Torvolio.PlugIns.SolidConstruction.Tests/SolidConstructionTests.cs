using System.Linq;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SolidConstruction.Tests
{
    public class SolidConstructionTests
    {
        /// <summary>Shows the Solid constructions category and clicks one of its tools (or one in its popups).</summary>
        static void Click(MDIParent window, string caption)
        {
            UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
            window.InvokeToolClickEvent(toolbars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Solid constructions").Key);
            window.InvokeToolClickEvent(toolbars.Toolbars["What"].Tools.Cast<ToolBase>().Where(t => t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False)
                .SelectMany(t => t is PopupMenuTool menu ? new[] { t }.Concat(menu.Tools.Cast<ToolBase>()) : new[] { t })
                .First(t => t.SharedProps.Caption == caption).Key);
        }

        /// <summary>In a plan view the box tool places a box per click; the difference tool, given the two boxes
        /// overlapping by half (a click on an edge of each), replaces them by one solid of half a box's volume, which
        /// the separate tool takes apart again.</summary>
        [Fact]
        public void BoxToolPlacesBoxesAndTheDifferenceToolCutsOneFromTheOtherWhichSeparateTakesApart()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                BFoil foil = Application.ActiveFoil;
                View2D view = (View2D)window.ActiveMdiChild;
                Vector3 centre = ((ViewMapGeo)view.ViewMap).DCtoWC(new System.Drawing.Point(view.ClientSize.Width / 3, view.ClientSize.Height / 2));
                Click(window, "Box");
                ProgramWindow.Point(centre.x, centre.y);
                BaseSolidConstruction first = foil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                IBounds box = first.Solids.GetBounds();
                double width = box.BoxMax.x - box.BoxMin.x, volume = first.Solids[0].Volume();
                Assert.True(volume > 0);
                ProgramWindow.Point(centre.x + width / 2, centre.y);
                Application.ActiveDocument.ToolStack.AbortAllTools();
                Assert.Equal(2, foil.BaseObjectList.OfType<BaseSolidConstruction>().Count());

                Click(window, "Difference of solids");
                foreach (Vector3 edge in new[] { new Vector3(box.BoxMin.x + width / 4, box.BoxMin.y, 0), new Vector3(box.BoxMax.x + width / 4, box.BoxMax.y, 0) })
                {
                    System.Drawing.Point pixel = ((ViewMapGeo)view.ViewMap).WCtoDC(edge);
                    ProgramWindow.Mouse(view, "MouseMove", pixel.X, pixel.Y, System.Windows.Forms.MouseButtons.None);
                    ProgramWindow.Click(view, pixel.X, pixel.Y);
                }

                BaseSolidConstruction result = foil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                Assert.Equal(volume / 2, result.Solids[0].Volume(), 6);
                Assert.Equal(box.BoxMin.x, result.Solids.GetBounds().BoxMin.x, 6);
                Assert.Equal(box.BoxMin.x + width / 2, result.Solids.GetBounds().BoxMax.x, 6);

                // The separate tool, given the cut by a click on its edge, puts each box of it back as a solid of its
                // own; Undo takes both steps back to the cut and Redo makes them again.
                Click(window, ResourceHelper.GetString("strEditObjectsSeparate"));
                System.Drawing.Point at = ((ViewMapGeo)view.ViewMap).WCtoDC(new Vector3(box.BoxMin.x + width / 4, box.BoxMin.y, 0));
                ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, System.Windows.Forms.MouseButtons.None);
                ProgramWindow.Click(view, at.X, at.Y);
                Assert.Equal(2, foil.BaseObjectList.OfType<BaseSolidConstruction>().Count());
                Application.ActiveDocument.ToolStack.AbortAllTools();
                window.InvokeToolClickEvent("Undo");
                window.InvokeToolClickEvent("Undo");
                Assert.Same(result, foil.BaseObjectList.OfType<BaseSolidConstruction>().Single());
                window.InvokeToolClickEvent("Redo");
                window.InvokeToolClickEvent("Redo");
                Assert.Equal(2, foil.BaseObjectList.OfType<BaseSolidConstruction>().Count());
                Assert.DoesNotContain(result, foil.BaseObjectList.OfType<BaseSolidConstruction>());
            });
        }
            /// <summary>A box placed with the box tool opens its properties dialog (Edit/Properties); its width typed on
        /// the box's own page of the dialog reaches the solid, which doubles its volume.</summary>
        [Fact]
        public void AWidthTypedInTheBoxPropertiesReachesTheSolid()
        {
            ProgramWindow.Run(window =>
            {
                BaseSolidConstruction box = PlaceBox(window, out double volume, out double width);
                Assert.Single(TypeWidth(window, box, 2 * width));
                Assert.Equal(2 * volume, Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Single().Solids[0].Volume(), 6);
            });
        }

        /// <summary>Undo of a box's width changed in its properties puts the box back as it was, drawn in the plan:
        /// a click on its old edge selects it.</summary>
        [Fact]
        public void UndoOfAChangedWidthPutsTheBoxBackIntoThePlan()
        {
            ProgramWindow.Run(window =>
            {
                BaseSolidConstruction box = PlaceBox(window, out double volume, out double width);
                IBounds bounds = box.Solids.GetBounds();
                TypeWidth(window, box, 2 * width);
                window.InvokeToolClickEvent("Undo");
                Application.ActiveDocument.SelectObjects(new SelectionList(), true);

                View2D view = (View2D)window.ActiveMdiChild;
                System.Drawing.Point pixel = ((ViewMapGeo)view.ViewMap).WCtoDC(new Vector3(bounds.BoxMin.x + width / 4, bounds.BoxMin.y, 0));
                ProgramWindow.Mouse(view, "MouseMove", pixel.X, pixel.Y, System.Windows.Forms.MouseButtons.None);
                ProgramWindow.Click(view, pixel.X, pixel.Y);
                ProgramWindow.Wait(System.Windows.Forms.SystemInformation.DoubleClickTime + 300);
                BaseSolidConstruction back = Assert.Single(Application.ActiveDocument.SelectedObjects.Cast<object>().OfType<BaseSolidConstruction>());
                Assert.Equal(volume, back.GetVolume(), 6);
            });
        }

        /// <summary>A box of 3 x 2 x 1 with a box of 1 x 0.5 cut through its middle (both placed by the box tool at (2, 3)
        /// and sized in their properties, the difference tool given a click on an edge of each): Separate and Dissolve
        /// take the cut at a click on its front edge 0.2 m from the corner, two pixels off the edge as for a box without
        /// a hole, and Undo takes it back.</summary>
        [Fact]
        public void SeparateAndDissolveTakeABoxWithAHoleThroughItAtItsEdge()
        {
            ProgramWindow.Run(window =>
            {
                BaseSolidConstruction box = PlaceBox(window, out double volume, out double width);
                TypeSize(window, box, 3, 2, 1);
                Click(window, "Box");
                ProgramWindow.Point(2, 3);
                Application.ActiveDocument.ToolStack.AbortAllTools();
                TypeSize(window, Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Last(), 1, 0.5, 1);
                View2D view = (View2D)window.ActiveMdiChild;
                Application.ActiveDocument.SelectObjects(new SelectionList(), true);
                Click(window, "Difference of solids");
                ClickAt(view, new Vector3(1, 2, 0), System.Windows.Forms.MouseButtons.Left);
                ClickAt(view, new Vector3(1.7, 2.75, 0), System.Windows.Forms.MouseButtons.Left);
                BaseSolidConstruction cut = Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                Assert.Equal(5.5, cut.Solids[0].Volume(), 6);
                // two pixels in front of its front edge, 0.2 m from the corner (within the hit radius of four pixels)
                System.Drawing.Point at = ((ViewMapGeo)view.ViewMap).WCtoDC(new Vector3(0.7, 2, 0));
                foreach (string tool in new[] { "strEditObjectsSeparate", "strEditObjectsDissolve" })
                {
                    Application.ActiveDocument.ToolStack.AbortAllTools();
                    Click(window, ResourceHelper.GetString(tool));
                    ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y + 2, System.Windows.Forms.MouseButtons.None);
                    ProgramWindow.Click(view, at.X, at.Y + 2);
                    Assert.Equal(2, Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Count());
                    Application.ActiveDocument.ToolStack.AbortAllTools();
                    window.InvokeToolClickEvent("Undo");
                    window.InvokeToolClickEvent("Undo");
                    Assert.Same(cut, Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Single());
                }
            });
        }

        /// <summary>The properties (Edit/Properties) of a box and of a subtraction placed in the plan: the box's material box
        /// shows its material by name (it showed the type name of its items, which gave no text of their own), here the material
        /// made when the database has none for solids, Default material (it read "Default material name"), and its button
        /// reads Delete material (it read "Del material"), and the top page's 2D group of each reads 2D view (it read "View2 d").</summary>
        [Fact]
        public void TheSolidsPagesShowTheMaterialsNameAndThe2DView()
        {
            ProgramWindow.Run(window =>
            {
                BaseSolidConstruction box = PlaceBox(window, out double volume, out double width);
                View2D view = (View2D)window.ActiveMdiChild;
                Click(window, "Solid subtraction by rectangle");
                ProgramWindow.Key(view, System.Windows.Forms.Keys.Escape);
                ClickAt(view, new Vector3(6, 0, 0), System.Windows.Forms.MouseButtons.Left);
                ClickAt(view, new Vector3(8, 2, 0), System.Windows.Forms.MouseButtons.Left);
                Application.ActiveDocument.ToolStack.AbortAllTools();
                System.Collections.Generic.List<string> shown = new System.Collections.Generic.List<string>();
                foreach (BaseObject solid in new BaseObject[] { box, Application.ActiveFoil.BaseObjectList.OfType<BaseSolidSubtraction>().Single() })
                {
                    Application.ActiveDocument.SelectObject(solid, true);
                    Assert.Single(ProgramWindow.Answering(form =>
                    {
                        ((Torvolio.CyGUI.Base.CyPageDialog)form).PageContainer.SelectedPageNode = ((Torvolio.CyGUI.Base.CyPageDialog)form).PageContainer.PageNodes[0];
                        foreach (string name in new[] { "cboMaterial", "btnDelMaterial", "grpView2D" })
                            shown.AddRange(ProgramWindow.AllControls(form).Where(c => c.Name == name).Select(c => c.Text));
                        return ProgramWindow.Confirm(form);
                    }, () => window.InvokeToolClickEvent("EditProperties")));
                }
                Assert.Equal("Default material", ((Torvolio.CaltaRa.Materials.IAECMaterial)box.SolidProps.Materials[0]).Name);
                Assert.Equal(new[] { "Default material", "Delete material", "2D view", "2D view" }, shown);
            });
        }

        /// <summary>Width, depth and height typed on a box's page of its properties (Edit/Properties, OK).</summary>
        static void TypeSize(MDIParent window, BaseSolidConstruction box, params double[] size)
        {
            Application.ActiveDocument.SelectObject(box, true);
            Assert.Single(ProgramWindow.Answering(form =>
            {
                ((Torvolio.CyGUI.Base.CyPageDialog)form).PageContainer.SelectedPageNode = ((Torvolio.CyGUI.Base.CyPageDialog)form).PageContainer.PageNodes[0].PageNodes[0];
                string[] names = { "numWidth", "numDepth", "numHeight" };
                for (int i = 0; i < 3; i++)
                {
                    System.Windows.Forms.TextBox field = ProgramWindow.AllControls(ProgramWindow.AllControls(form)
                        .Single(c => c.Name == names[i])).OfType<System.Windows.Forms.TextBox>().Single();
                    Raise(field, "OnEnter");
                    field.Text = size[i].ToString(System.Globalization.CultureInfo.CurrentCulture);
                    Raise(field, "OnLeave");
                }
                return ProgramWindow.Confirm(form);
            }, () => window.InvokeToolClickEvent("EditProperties")));
        }

        /// <summary>A new document with a plan view holding one box placed by the box tool at (2, 3).</summary>
        static BaseSolidConstruction PlaceBox(MDIParent window, out double volume, out double width)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            Click(window, "Box");
            ProgramWindow.Point(2, 3);
            Application.ActiveDocument.ToolStack.AbortAllTools();
            BaseSolidConstruction box = Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
            volume = box.Solids[0].Volume();
            width = ((Torvolio.CySolid.Csg.CsgNodeBox)box.SolidProps.SolidTree.Root).Width;
            return box;
        }

        /// <summary>Opens the properties of a box (Edit/Properties), types a width on the box's page and confirms;
        /// returns the dialogs answered.</summary>
        static System.Collections.Generic.List<string> TypeWidth(MDIParent window, BaseSolidConstruction box, double width)
        {
            Application.ActiveDocument.SelectObject(box, true);
            return ProgramWindow.Answering(form =>
            {
                Torvolio.CyGUI.Base.CyPageDialog dialog = (Torvolio.CyGUI.Base.CyPageDialog)form;
                dialog.PageContainer.SelectedPageNode = dialog.PageContainer.PageNodes[0].PageNodes[0];
                System.Windows.Forms.TextBox field = ProgramWindow.AllControls(ProgramWindow.AllControls(form)
                    .Single(c => c.Name == "numWidth")).OfType<System.Windows.Forms.TextBox>().Single();
                Raise(field, "OnEnter");
                field.Text = width.ToString(System.Globalization.CultureInfo.CurrentCulture);
                Raise(field, "OnLeave");
                return ProgramWindow.Confirm(form);
            }, () => window.InvokeToolClickEvent("EditProperties"));
        }

        /// <summary>The split tool started in a plan view with a box selected takes the split line's two points and
        /// keeps the box's half behind the line.</summary>
        [Fact]
        public void TheSplitToolCutsTheSelectedBoxAlongALineInThePlan()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                BFoil foil = Application.ActiveFoil;
                Click(window, "Box");
                ProgramWindow.Point(0, 0);
                Application.ActiveDocument.ToolStack.AbortAllTools();
                BaseSolidConstruction box = foil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                double volume = box.Solids[0].Volume();
                Application.ActiveDocument.SelectObject(box, true);
                Click(window, "Split solid");
                ProgramWindow.Point(0, -5);
                ProgramWindow.Point(0, 5);

                BaseSolidConstruction half = foil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                Assert.Equal(volume / 2, half.Solids[0].Volume(), 6);
                Assert.Equal(0, half.Solids.GetBounds().BoxMax.x, 6);
            });
        }

        /// <summary>The sweep tool takes its plane with a first click in the plan, then the path's points (one clicked
        /// twice counts once) and places the sweep when Enter ends the path; a profile 0.2 wide and 0.3 high, chosen from
        /// the profile catalog on the sweep's page of its properties, is swept along the path.</summary>
        [Fact]
        public void TheSweepToolTakesAPlaneAndAPathAndItsPropertiesTakeAProfileFromTheCatalog()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                View2D view = (View2D)window.ActiveMdiChild;
                Click(window, "Sweep along a path");
                foreach (Vector3 point in new[] { new Vector3(1, 1, 0), new Vector3(0, 0, 0), new Vector3(3, 0, 0), new Vector3(3, 0, 0), new Vector3(3, 3, 0) })
                {
                    System.Drawing.Point pixel = ((ViewMapGeo)view.ViewMap).WCtoDC(point);
                    ProgramWindow.Mouse(view, "MouseMove", pixel.X, pixel.Y, System.Windows.Forms.MouseButtons.None);
                    ProgramWindow.Click(view, pixel.X, pixel.Y);
                }
                ProgramWindow.Key(view, System.Windows.Forms.Keys.Enter);
                BaseSolidConstruction sweep = Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                Assert.Equal(3, ((Torvolio.CyMath.Geo3D.Poly3)((Torvolio.CySolid.Csg.CsgNodeSweep)sweep.SolidProps.SolidTree.Root).Path).PointCount);

                // A profile saved in the catalog, chosen from the profile list of the sweep's page in its properties.
                string folder = SaveSection();
                Application.ActiveDocument.SelectObject(sweep, true);
                ProgramWindow.Answering(ProfileChooser(folder), () => window.InvokeToolClickEvent("EditProperties"));
                System.IO.Directory.Delete(folder, true);

                BaseSolidConstruction swept = Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                Assert.InRange(swept.Solids[0].Volume(), 0.06 * 6 * 0.95, 0.06 * 6 * 1.1);
                Assert.Equal(0.3, swept.Solids.GetBounds().BoxMax.z - swept.Solids.GetBounds().BoxMin.z, 6);
            });
        }

        /// <summary>The sweep tool's own properties, opened from its menu (a right click in the plan) once its plane is
        /// clicked, take a profile 0.2 wide and 0.3 high from the profile catalog, and the path clicked after it is swept
        /// with that profile; Cancel in its properties first leaves the tool drawing.</summary>
        [Fact]
        public void TheSweepToolTakesAProfileFromItsOwnProperties()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                View2D view = (View2D)window.ActiveMdiChild;
                Click(window, "Sweep along a path");
                ClickAt(view, new Vector3(1, 1, 0), System.Windows.Forms.MouseButtons.Left);
                string folder = SaveSection();
                ProgramWindow.Answering("Cancel", () => ToolProperties(view));
                Assert.IsType<Tools.SolidToolSweep>(Application.ActiveDocument.ToolStack.Peek());
                ProgramWindow.Answering(ProfileChooser(folder), () => ToolProperties(view));
                System.IO.Directory.Delete(folder, true);
                foreach (Vector3 point in new[] { new Vector3(0, 0, 0), new Vector3(3, 0, 0), new Vector3(3, 3, 0) })
                    ClickAt(view, point, System.Windows.Forms.MouseButtons.Left);
                ProgramWindow.Key(view, System.Windows.Forms.Keys.Enter);

                BaseSolidConstruction swept = Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                Assert.InRange(swept.Solids[0].Volume(), 0.06 * 6 * 0.95, 0.06 * 6 * 1.1);
                Assert.Equal(0.3, swept.Solids.GetBounds().BoxMax.z - swept.Solids.GetBounds().BoxMin.z, 6);
            });
        }

        /// <summary>The free solid tool given the path (0,0), (3,0), (3,3) in the plan (its segment dialog answered with
        /// Cancel) and ended with Enter places a solid along the path, one solid per leg. (A new path solid has no current
        /// segment, which its rebuild read, so the tool failed and placed nothing.)</summary>
        [Fact]
        public void TheFreeToolPlacesASolidAlongItsPath()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                View2D view = (View2D)window.ActiveMdiChild;
                Click(window, "Free solid along a path");
                ProgramWindow.Answering(form => ProgramWindow.AllControls(form).OfType<System.Windows.Forms.Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "Cancel"), () =>
                {
                    foreach (Vector3 point in new[] { new Vector3(0, 0, 0), new Vector3(3, 0, 0), new Vector3(3, 3, 0) })
                        ClickAt(view, point, System.Windows.Forms.MouseButtons.Left);
                    ProgramWindow.Key(view, System.Windows.Forms.Keys.Enter);
                });

                BaseSolidConstructionPath path = Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstructionPath>().Single();
                Assert.Equal(2, path.Solids.Count);
            });
        }

        /// <summary>Escape at the sweep tool's plane step leaves the tool drawing its path in the plan: Enter places the
        /// sweep, each point of its path on the plan's plane.</summary>
        [Fact]
        public void AfterEscapeAtThePlaneStepTheSweepToolPlacesItsPathInThePlan()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                View2D view = (View2D)window.ActiveMdiChild;
                Click(window, "Sweep along a path");
                ProgramWindow.Key(view, System.Windows.Forms.Keys.Escape);
                foreach (Vector3 point in new[] { new Vector3(0, 0, 0), new Vector3(3, 0, 0), new Vector3(3, 3, 0) })
                    ClickAt(view, point, System.Windows.Forms.MouseButtons.Left);
                ProgramWindow.Key(view, System.Windows.Forms.Keys.Enter);

                Torvolio.CySolid.Csg.CsgNodeSweep node = (Torvolio.CySolid.Csg.CsgNodeSweep)Application.ActiveFoil.BaseObjectList
                    .OfType<BaseSolidConstruction>().Single().SolidProps.SolidTree.Root;
                Assert.Equal(3, ((Torvolio.CyMath.Geo3D.Poly3)node.Path).PointCount);
                Assert.Equal(3, node.Planes.Count);
                Assert.All(node.Planes, plane => Assert.True(plane.Normal.NearEqual(Vector3.unitZ)));
            });
        }

        /// <summary>Escape at the plane step of the box by rectangle and the solid subtraction by rectangle leaves each tool
        /// taking its rectangle in the plan: two corners clicked place a box 4 by 2 on the plan's plane, and a subtraction.</summary>
        [Fact]
        public void AfterEscapeAtThePlaneStepTheRectangleToolsPlaceTheirSolidInThePlan()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                View2D view = (View2D)window.ActiveMdiChild;
                foreach (string tool in new[] { "Box by rectangle", "Solid subtraction by rectangle" })
                {
                    Click(window, tool);
                    ProgramWindow.Key(view, System.Windows.Forms.Keys.Escape);
                    ClickAt(view, new Vector3(0, 0, 0), System.Windows.Forms.MouseButtons.Left);
                    ClickAt(view, new Vector3(4, 2, 0), System.Windows.Forms.MouseButtons.Left);
                }

                BaseSolidConstruction box = Application.ActiveFoil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                IBounds bounds = box.Solids.GetBounds();
                Assert.Equal(4, bounds.BoxMax.x - bounds.BoxMin.x, 1);
                Assert.Equal(2, bounds.BoxMax.y - bounds.BoxMin.y, 1);
                Assert.Equal(0, bounds.BoxMin.z, 6);
                Assert.Single(Application.ActiveFoil.BaseObjectList.OfType<BaseSolidSubtraction>());
            });
        }

        /// <summary>A click with a mouse button at a point of the plan.</summary>
        static void ClickAt(View2D view, Vector3 point, System.Windows.Forms.MouseButtons button)
        {
            System.Drawing.Point pixel = ((ViewMapGeo)view.ViewMap).WCtoDC(point);
            ProgramWindow.Mouse(view, "MouseMove", pixel.X, pixel.Y, System.Windows.Forms.MouseButtons.None);
            ProgramWindow.Click(view, pixel.X, pixel.Y, button);
        }

        /// <summary>Opens the running tool's properties as a user does: a right click in the plan shows the tool's menu,
        /// and its Properties entry is clicked (the menu closes first, as a click on an entry closes it).</summary>
        static void ToolProperties(View2D view)
        {
            Torvolio.CyCore.Tools.Tool tool = Application.ActiveDocument.ToolStack.Peek();
            System.Windows.Forms.Timer user = new System.Windows.Forms.Timer { Interval = 100 };
            user.Tick += (sender, e) =>
            {
                if (tool.Menu == null)
                    return;
                user.Stop();
                System.Windows.Forms.MenuItem properties = tool.Menu.MenuItems.Cast<System.Windows.Forms.MenuItem>().Single(i => i.Text == "Properties");
                typeof(System.Windows.Forms.ContextMenu).GetMethod("Hide", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(tool.Menu, null);
                view.BeginInvoke((System.Windows.Forms.MethodInvoker)properties.PerformClick);
            };
            user.Start();
            System.Drawing.Point pixel = ((ViewMapGeo)view.ViewMap).WCtoDC(new Vector3(0, 0, 0));
            ProgramWindow.Click(view, pixel.X, pixel.Y, System.Windows.Forms.MouseButtons.Right);
            ProgramWindow.Wait(1000);
            user.Dispose();
        }

        /// <summary>Saves a profile 0.2 wide and 0.3 high in a new catalog folder; returns the folder.</summary>
        static string SaveSection()
        {
            string folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
            System.IO.Directory.CreateDirectory(folder);
            Torvolio.CyMath.Geo2D.Poly2 section = new Torvolio.CyMath.Geo2D.Poly2();
            foreach (Vector2 corner in new[] { new Vector2(0, 0), new Vector2(0.2, 0), new Vector2(0.2, 0.3), new Vector2(0, 0.3) })
                section.Points.Add(corner);
            section.Closed = true;
            Assert.True(new Torvolio.CaltaRa.Elements.Profile.ProfileWriter().Write(new Torvolio.CyMath.Geo2D.Profile2(section), System.IO.Path.Combine(folder, "Section.profile")));
            return folder;
        }

        /// <summary>A user in a solid's properties: selects the sweep's page, opens its profile list, goes to the folder,
        /// double-clicks the profile there and confirms.</summary>
        static System.Func<System.Windows.Forms.Form, System.Windows.Forms.Button> ProfileChooser(string folder)
        {
            bool selecting = false;
            return form =>
            {
                Torvolio.CyGUI.Base.CyPageDialog dialog = (Torvolio.CyGUI.Base.CyPageDialog)form;
                Torvolio.CyGUI.Base.CyPageNode page = dialog.PageContainer.PageNodes[0].PageNodes[0];
                if (dialog.PageContainer.SelectedPageNode != page)
                {
                    if (!selecting)
                        form.BeginInvoke((System.Windows.Forms.MethodInvoker)(() => dialog.PageContainer.SelectedPageNode = page));
                    selecting = true;
                    return null;
                }
                Torvolio.CyGUI.Controls.CatalogFileSelector profiles = ProgramWindow.AllControls(form).OfType<Torvolio.CyGUI.Controls.CatalogFileSelector>().Single();
                ProgramWindow.Key(profiles, System.Windows.Forms.Keys.F4);
                Torvolio.CyGUI.Controls.CatalogCategoryListView list = ((Torvolio.CyGUI.Controls.CatalogFileSelectionControl)profiles.ControlContainer.Control).CategoryListView;
                list.CurrentPath = folder;
                list.Items.OfType<Torvolio.CyGUI.Controls.CatalogListViewItem>().Single(i => !i.IsDir).Selected = true;
                typeof(System.Windows.Forms.Control).GetMethod("OnDoubleClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                    .Invoke(list, new object[] { System.EventArgs.Empty });
                return ProgramWindow.Confirm(form);
            };
        }

        /// <summary>The Solid constructions category offers each boolean operation once: Clear and Subtraction, the
        /// other names of Merge and Difference, add no second button.</summary>
        [Fact]
        public void TheCategoryOffersEachBooleanOperationOnce()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(toolbars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Solid constructions").Key);
                string[] captions = toolbars.Toolbars["What"].Tools.Cast<ToolBase>().Where(t => t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False)
                    .SelectMany(t => t is PopupMenuTool menu ? new[] { t }.Concat(menu.Tools.Cast<ToolBase>()) : new[] { t })
                    .Select(t => t.SharedProps.Caption).ToArray();
                foreach (string operation in new[] { "Merge solids", "Union of solids", "Intersection of solids", "Difference of solids" })
                    Assert.Single(captions, operation);
            });
        }

        /// <summary>Raises a focus event of a control (OnEnter, OnLeave) as the window system raises it.</summary>
        static void Raise(System.Windows.Forms.Control control, string what)
        {
            typeof(System.Windows.Forms.Control).GetMethod(what, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic,
                null, new[] { typeof(System.EventArgs) }, null).Invoke(control, new object[] { System.EventArgs.Empty });
        }
    }
}
