using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.PartsList;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo.IO;
using Torvolio.CyRoof;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.RoofConstruction.Tests
{
    public class RoofConstructionTests
    {
        /// <summary>The plug-in object the host created.</summary>
        static IPlugIn PlugIn
        {
            get { return CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).Single(p => p is RoofConstruction); }
        }

        /// <summary>A new document with a roof over a 10 m x 8 m plan, drawn with the plug-in's rectangle tool in
        /// the 2D view, its roof dialog confirmed (after the given section types are chosen on its section pages);
        /// returns the roof and the number of the plug-in's pages the dialog showed.</summary>
        static BaseRoofShape DrawRoof(Torvolio.ZenlaFen.MDIParent window, out int pages, params RoofSectionType[] types)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            // building elements are drawn in a plan view (the new document's own view is a thermal bridge detail)
            window.InvokeToolClickEvent("New2DView");
            Document doc = CyApp.ActiveDocument;
            // The window gives the plug-in's roof tools (their kind) no button yet: the rectangle tool is started by
            // the handler of its button, on the plug-in object the host created.
            PlugIn.GetType().GetMethod("OnHowRoofRect", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { CyApp.ActiveView, Guid.Empty });
            Assert.IsType<RoofToolRect>(doc.ToolStack.Peek());
            BaseRoofShape roof = null;
            Document.InsertObjectsEventHandler inserted = (d, e) => roof = roof ?? e.Objects.OfType<BaseRoofShape>().FirstOrDefault();
            Document.InsertedObjects += inserted;
            int shown = 0;
            try
            {
                Assert.Equal(Tool.Result.GoOn, ProgramWindow.Point(0, 0));
                ProgramWindow.Answering(form =>
                {
                    shown = ProgramWindow.AllControls(form).Count(c => c.GetType().Assembly == typeof(RoofConstruction).Assembly);
                    for (int i = 0; i < types.Length; i++)
                        EditPage((CyPageDialog)form, i, page =>
                        {
                            RoofSectionTypeComboBox box = ProgramWindow.AllControls(page).OfType<RoofSectionTypeComboBox>().Single();
                            box.SelectedIndex = box.FindIndex(types[i]);
                        });
                    return ProgramWindow.Confirm(form);
                }, () => Assert.Equal(Tool.Result.Finished, ProgramWindow.Point(10, 8)));
            }
            finally
            {
                Document.InsertedObjects -= inserted;
            }
            pages = shown;
            return roof;
        }

        /// <summary>The rectangle tool takes the corners of a 10 m x 8 m plan, the roof dialog with the plug-in's
        /// pages is confirmed, and a roof of four sections is inserted. It is hipped (equal pitches): its ridge is as
        /// long as the long side less the short side (10 - 8 = 2), and its timber structure has one hip rafter per
        /// corner, all four alike, and a ridge purlin. The roof shows in the plan: a click on it there selects it.</summary>
        [Fact]
        public void RectangleToolInsertsAHippedRoofWithItsTimberStructure()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);

                Assert.True(pages > 0);
                Assert.NotNull(roof);
                Assert.Equal(4, roof.RoofProps.RoofSections.Count);

                var parts = Timbers(roof);
                var ridges = roof.Roof.GetRoofPolygons().Cast<CyRoofSurface>().SelectMany(f => f.GetEdges(true).Rays.Cast<RayXYZ>())
                    .Where(r => ((CyRoofEdge)r.Tag).Info.TypeID == CyRoofEdgeInfo.EDGE_Ridge).ToList();
                Assert.NotEmpty(ridges);
                Assert.All(ridges, r => Assert.Equal(2.0, r.Dir.Length, 6));
                TimberPart hips = Assert.Single(parts, p => p.NodeRef.Typ == 10019);
                Assert.Equal(4, hips.Cnt);
                Assert.Contains(parts, p => p.NodeRef.Name == Torvolio.CaltaRa.ResourceHelper.GetString("strRidgePurlin"));

                Assert.Same(roof, Assert.Single(SelectedByAClickOnTheRoof(window)));
            });
        }

        /// <summary>The roof's timber list, the solids of its timber structure built first as the timber report builds
        /// them.</summary>
        static List<TimberPart> Timbers(object roof)
        {
            var structure = ((BaseRoofShape)roof).CreateRoofStructureTree();
            structure.CreateSolids(null);
            return new TimberList(structure).Create().Cast<TimberPart>().ToList();
        }

        /// <summary>The roof's solids with those of its timbers (the extended roof's beams are elements of their own
        /// under its creases).</summary>
        static Torvolio.CySolid.Collections.SolidCollList Solids(BaseRoofShape roof)
        {
            var solids = new Torvolio.CySolid.Collections.SolidCollList();
            foreach (BConstructionalElement element in new object[] { roof }.Concat(roof.FindChildren(null, true).Cast<object>()).OfType<BConstructionalElement>())
                foreach (Torvolio.CySolid.Solid solid in element.Solids)
                    solids.Add(solid);
            return solids;
        }

        /// <summary>What a click in the middle of the drawn roof's plan selects in the active plan view (zoomed out
        /// until the plan is in view).</summary>
        static IEnumerable<object> SelectedByAClickOnTheRoof(Torvolio.ZenlaFen.MDIParent window)
        {
            var view = (Torvolio.ZenlaFen.View2D)CyApp.ActiveView;
            var map = (Torvolio.CyCore.ViewMap2D)view.ViewMap;
            ProgramWindow.Key(view, Keys.Escape);
            for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(10, 8, 0))); step++)
                window.InvokeToolClickEvent("ZoomOut");
            System.Drawing.Point at = map.WCtoDC(new Vector3(5, 4, 0));
            ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, MouseButtons.None);
            ProgramWindow.Click(view, at.X, at.Y);
            ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
            return CyApp.ActiveDocument.SelectedObjects.Cast<object>();
        }

        /// <summary>A drawn roof is written to a file (as the code's writer writes it behind the demo check: Save
        /// itself refuses in the demo), its document closed and read back by File/Open through the program's open
        /// dialog: the document holds the roof with as many sections, and a click on it in the plan selects it.</summary>
        [Fact]
        public void ADrawnRoofIsReadBackFromItsFile()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape drawn = DrawRoof(window, out int pages);
                Document doc = CyApp.ActiveDocument;
                int sections = drawn.FindChildren(typeof(BaseRoofSection), false).Count;
                Assert.Equal(4, sections);
                IDocumentWriter writer = (IDocumentWriter)IOManager.IORegistry[CyFileType.Document].Writers[0];
                // a folder of its own: the open dialog lists the folder it shows
                string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
                string file = Path.Combine(folder, "roof" + writer.SupportedFileTypes[0].DefaultExtension);
                try
                {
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
                    BaseRoofShape roof = Assert.Single(back.FindBaseObjectsByType<BaseRoofShape>(false));
                    Assert.Equal(sections, roof.FindChildren(typeof(BaseRoofSection), false).Count);
                    Assert.Same(roof, Assert.Single(SelectedByAClickOnTheRoof(window)));
                }
                finally
                {
                    Directory.Delete(folder, true);
                }
            });
        }

        /// <summary>The roof category's roof window, placed free by a click on a roof surface, is in the plan: a
        /// click on it there selects it (the roof under it, drawn at the same priority, is found there too).</summary>
        [Fact]
        public void ARoofWindowPlacedOnARoofIsSelectedByAClickInThePlan()
        {
            ProgramWindow.Run(window =>
            {
                Assert.NotNull(DrawRoof(window, out int pages));
                var view = (Torvolio.ZenlaFen.View2D)CyApp.ActiveView;
                var map = (Torvolio.CyCore.ViewMap2D)view.ViewMap;
                ProgramWindow.Key(view, Keys.Escape);
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(10, 8, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                System.Drawing.Point at = map.WCtoDC(new Vector3(5, 1.5, 0));
                Action click = () =>
                {
                    ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, MouseButtons.None);
                    ProgramWindow.Click(view, at.X, at.Y);
                };
                window.InvokeToolClickEvent("099b6712-d9be-4395-b819-d6535407663d");
                window.InvokeToolClickEvent("01637c14-2f42-46b2-862f-938380843f0c");
                click();
                ProgramWindow.Key(view, Keys.Escape);
                BaseRoofWindow roofWindow = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofWindow>(false, null).Cast<BaseRoofWindow>());
                // the roof lies under it at the same drawing priority: a second click at the same point steps to the
                // next object found there
                for (int clicks = 0; clicks == 0 || (clicks < 2 && !CyApp.ActiveDocument.SelectedObjects.Contains(roofWindow)); clicks++)
                {
                    click();
                    ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                }
                Assert.Same(roofWindow, Assert.Single(CyApp.ActiveDocument.SelectedObjects.Cast<object>()));
            });
        }

        /// <summary>The roof category's solar panel, placed free by a click on the drawn roof's front surface, is drawn in the
        /// plan where it lies: its outline's points are all near the click. (They were infinite or not numbers: the outline was
        /// raised onto the XZ plane along X.) Its dialog (Edit/Properties) lists its top view page as Top view, whose labels
        /// read Line properties and Fill properties, whole (they read "Solar panel rep top view", "Top view line props", cut,
        /// and "Top view fill props").</summary>
        [Fact]
        public void ASolarPanelPlacedOnARoofIsDrawnInThePlanWhereItLies()
        {
            ProgramWindow.Run(window =>
            {
                Assert.NotNull(DrawRoof(window, out int pages));
                var view = (Torvolio.ZenlaFen.View2D)CyApp.ActiveView;
                ProgramWindow.Key(view, Keys.Escape);
                window.InvokeToolClickEvent("77cc6101-81ea-49b0-a9ef-51d99f7b2747");
                window.InvokeToolClickEvent("7a702fc3-054f-470c-af35-6a7f49d212f2");
                ProgramWindow.Point(5, 1.5);
                ProgramWindow.Key(view, Keys.Escape);
                BaseSolarPanel panel = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseSolarPanel>(false, null).Cast<BaseSolarPanel>());
                List<Vector2> points = ((Torvolio.CyCore.ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary[panel].Cast<Torvolio.CyCore.V2D.V2DObject>()
                    .Select(v => v.GetLines()).Where(l => l != null).SelectMany(l => l.Cast<Torvolio.CyMath.Geo2D.Line2>()).SelectMany(l => new[] { l.p1, l.p2 }).ToList();
                Assert.NotEmpty(points);
                Assert.All(points, p => Assert.True(p.GetDistanceTo(new Vector2(5, 1.5)) < 2, p.ToString()));

                CyApp.ActiveDocument.SelectObject(panel, true);
                List<string> texts = new List<string>();
                Assert.Single(ProgramWindow.Answering(form =>
                {
                    CyDialogPageContainer pages = ((CyPageDialog)form).PageContainer;
                    pages.SelectedPageNode = Nodes(pages.PageNodes).Single(n => n.DialogPage is RoofPanels.SolarPanelRepTopViewPage);
                    texts.Add(pages.SelectedPageNode.Text);
                    texts.AddRange(pages.SelectedPageNode.DialogPage.Controls.OfType<Label>().Select(l => TextRenderer.MeasureText(l.Text, l.Font).Width > l.Width ? l.Text + " cut" : l.Text));
                    return ProgramWindow.AllControls(form).OfType<Button>().First(b => b.Text == "Cancel");
                }, () => window.InvokeToolClickEvent("EditProperties")));
                Assert.Equal(new[] { "Top view", "Line properties", "Fill properties" }, texts);
            });
        }

        /// <summary>The constructional parts' chimney, placed free by its buttons in the middle of a drawn roof, is
        /// assigned to the roof and reaches up through it, and the roof's surfaces get its cut-out at once (not only
        /// after Undo and Redo); Undo takes the chimney and the cut-out back.</summary>
        [Fact]
        public void AChimneyPlacedInARoofCutsItsHoleInTheRoof()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);
                Document doc = CyApp.ActiveDocument;
                Func<int> holes = () => roof.FindChildren(typeof(BaseRoofSurface), true).Cast<BaseRoofSurface>()
                    .Sum(s => s.RoofSurface.Holes == null ? 0 : s.RoofSurface.Holes.Count);
                Assert.Equal(0, holes());
                window.InvokeToolClickEvent("0fa0d621-f80e-5077-8d49-ea3eed096296");
                window.InvokeToolClickEvent("b4495a41-b180-5292-921a-09b1674e36a0");
                Assert.Equal(Tool.Result.Ok, ProgramWindow.Point(5, 4));
                ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Escape);

                BaseChimney chimney = Assert.Single(doc.FindBaseObjectsByType<BaseChimney>(false, null));
                Assert.Same(roof, chimney.ParentRoof);
                Assert.True(chimney.Height > roof.ParentStory.Props.Height);
                Assert.True(holes() > 0);

                window.InvokeToolClickEvent("Undo");
                Assert.Empty(doc.FindBaseObjectsByType<BaseChimney>(false, null));
                Assert.Equal(0, holes());
            });
        }

        /// <summary>The gable dormer, started by its buttons and placed by a click on the drawn roof's front surface in
        /// the plan, shows its dialog with a page for each of its three sections, each listing the section types it
        /// accepts; OK puts the dormer into the roof section under the click and rebuilds the roof's tree, which puts
        /// the dormer's walls (front and cheeks) into the document; Undo takes the dormer and its walls out again.</summary>
        [Fact]
        public void ADormerPlacedOnARoofGoesIntoTheRoofSectionUnderTheClick()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);
                Document doc = CyApp.ActiveDocument;
                var view = (Torvolio.ZenlaFen.View2D)CyApp.ActiveView;
                var map = (Torvolio.CyCore.ViewMap2D)view.ViewMap;
                ProgramWindow.Key(view, Keys.Escape);
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(10, 8, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                window.InvokeToolClickEvent("2ebceb20-911f-47da-9609-7f086902417a");
                window.InvokeToolClickEvent("36ae329d-a416-4464-9ea2-f6d5412a7838");
                System.Drawing.Point at = map.WCtoDC(new Vector3(5, 1.5, 0));
                List<int> sectionTypes = null;
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    sectionTypes = Pages(((CyPageDialog)form).PageContainer.PageNodes).OfType<RoofSectionPage>()
                        .Select(p => ProgramWindow.AllControls(p).OfType<RoofSectionTypeComboBox>().Single().Items.Count).ToList();
                    return ProgramWindow.Confirm(form);
                }, () =>
                {
                    ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, MouseButtons.None);
                    ProgramWindow.Click(view, at.X, at.Y);
                });
                Assert.Single(answered);
                Assert.Equal(new[] { 2, 2, 2 }, sectionTypes);
                BaseDormer dormer = Assert.Single(doc.FindBaseObjectsByType<BaseDormer>(false, null));
                Assert.Same(roof, ((BaseRoofSection)dormer.Parent).FindParent(typeof(BaseRoofShape)));
                Assert.Equal(3, doc.FindBaseObjectsByType<BaseWall>(false, null).Cast<BaseWall>().Count(w => w.Parent == dormer));

                window.InvokeToolClickEvent("Undo");
                Assert.Empty(doc.FindBaseObjectsByType<BaseDormer>(false, null));
                Assert.Empty(doc.FindBaseObjectsByType<BaseWall>(false, null));
            });
        }

        /// <summary>A gable dormer placed by a click on the drawn roof's front surface, its second and third sections
        /// lowered to 2 m on its dialog, then moved with the move tool the dormer gives (as Move on it asks) by a click
        /// higher up the same surface, its dialog confirmed: the moved dormer's sections stay at 2 m. (The new dormer's
        /// sections start at 2.4 m; being higher than the source's, they were raised by the gap instead of lowered, to
        /// 2.8 m. The dialog itself takes the heights it loads down by under 2 cm, so they are compared to the
        /// decimetre.)</summary>
        [Fact]
        public void ADormerMovedUpTheRoofKeepsTheSectionHeightsSetOnItsDialog()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoof(window, out int pages);
                Document doc = CyApp.ActiveDocument;
                var view = (Torvolio.ZenlaFen.View2D)CyApp.ActiveView;
                var map = (Torvolio.CyCore.ViewMap2D)view.ViewMap;
                ProgramWindow.Key(view, Keys.Escape);
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(10, 8, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                window.InvokeToolClickEvent("2ebceb20-911f-47da-9609-7f086902417a");
                window.InvokeToolClickEvent("36ae329d-a416-4464-9ea2-f6d5412a7838");
                System.Drawing.Point at = map.WCtoDC(new Vector3(5, 1.5, 0));
                Assert.Single(ProgramWindow.Answering(form =>
                {
                    for (int i = 1; i < 3; i++)
                        EditPage((CyPageDialog)form, i, page => Type(page, "numHeight", 2.0));
                    return ProgramWindow.Confirm(form);
                }, () =>
                {
                    ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, MouseButtons.None);
                    ProgramWindow.Click(view, at.X, at.Y);
                }));
                BaseDormerShape source = (BaseDormerShape)Assert.Single(doc.FindBaseObjectsByType<BaseDormer>(false, null));
                Assert.Equal(2.0, source.RoofProps.RoofSections[1].RoofCreases[0].Height, 6);

                doc.ToolStack.Push(source.GetMutationTool(Modifications.MoveX | Modifications.MoveY | Modifications.MoveZ), true);
                System.Drawing.Point higher = map.WCtoDC(new Vector3(5, 2.5, 0));
                Assert.Single(ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () =>
                {
                    ProgramWindow.Mouse(view, "MouseMove", higher.X, higher.Y, MouseButtons.None);
                    ProgramWindow.Click(view, higher.X, higher.Y);
                }));
                BaseDormer moved = Assert.Single(doc.FindBaseObjectsByType<BaseDormer>(false, null).Cast<BaseDormer>());
                Assert.NotSame(source, moved);
                for (int i = 1; i < 3; i++)
                    Assert.Equal(2.0, moved.RoofProps.RoofSections[i].RoofCreases[0].Height, 1);
            });
        }

        /// <summary>The roof's properties (Edit/Properties on the selected roof) cancelled, then the gable dormer placed by a
        /// click on the roof's front surface and its dialog confirmed: the dormer goes into the roof section under the click.
        /// (After the Cancel the dialog's OK inserted nothing and said nothing.)</summary>
        [Fact]
        public void ADormerIsPlacedOnARoofWhosePropertiesWereCancelled()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);
                Document doc = CyApp.ActiveDocument;
                var view = (Torvolio.ZenlaFen.View2D)CyApp.ActiveView;
                var map = (Torvolio.CyCore.ViewMap2D)view.ViewMap;
                ProgramWindow.Key(view, Keys.Escape);
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(10, 8, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                doc.SelectObject(roof, true);
                Assert.Single(ProgramWindow.Answering("Cancel", () => window.InvokeToolClickEvent("EditProperties")));
                window.InvokeToolClickEvent("2ebceb20-911f-47da-9609-7f086902417a");
                window.InvokeToolClickEvent("36ae329d-a416-4464-9ea2-f6d5412a7838");
                System.Drawing.Point at = map.WCtoDC(new Vector3(5, 1.5, 0));
                Assert.Single(ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () =>
                {
                    ProgramWindow.Mouse(view, "MouseMove", at.X, at.Y, MouseButtons.None);
                    ProgramWindow.Click(view, at.X, at.Y);
                }));
                BaseDormer dormer = Assert.Single(doc.FindBaseObjectsByType<BaseDormer>(false, null));
                Assert.Same(roof, ((BaseRoofSection)dormer.Parent).FindParent(typeof(BaseRoofShape)));
            });
        }

        /// <summary>The roof's properties (Edit/Properties on the selected roof) list its sections as Roof section 1 to 4,
        /// each with its Jamb sill and Inferior purlin page, its wood construction page reads Manual, Free timber construction,
        /// Fixed distance (ticked, the distance label reads Rafter distance, whole) and Purlin height, its verge page Always
        /// visible and its jamb sill page's jamb wall Distance, and each label of the jamb sill page shows its whole text. (They
        /// read their resource names: "Roof section title", "Jamp sill" and "Jamp sill page", "Jamp sill inf purlin", "Box manuel",
        /// "Free timber cons", "With fix rafter dist", "Height be", "Allways visible", "Jamp wall distance"; Lower edge and Upper
        /// edge showed Lower and Upper, "Rafter fix distance" Rafter fix.) The section type box names the kinds of section and
        /// the jamb sill page's transfer heights name the edge each height is taken from (they read "Roof section roof" and
        /// "0.2321Jamp sill cbo eaves").</summary>
        [Fact]
        public void TheRoofsPropertiesNameItsSectionPagesAndFields()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);
                CyApp.ActiveDocument.SelectObject(roof, true);
                List<string> names = new List<string>(), fields = new List<string>(), cut = new List<string>(), types = new List<string>(), heights = new List<string>();
                string[] named = { "chkWithFixRafterDist", "lblMaxDistance", "lblHeightBE", "boxManuel", "chkFreeTimberCons", "optAllwaysVisible", "lblJampWallDistance" };
                Assert.Single(ProgramWindow.Answering(form =>
                {
                    CyPageDialog dialog = (CyPageDialog)form;
                    foreach (CyPageNode node in Nodes(dialog.PageContainer.PageNodes))
                    {
                        dialog.PageContainer.SelectedPageNode = node;
                        names.Add(node.Text + (node.DialogPage.Text == node.Text ? "" : " / " + node.DialogPage.Text));
                        if (node.DialogPage is WoodConstructionPage)
                            ((CheckBox)ProgramWindow.AllControls(node.DialogPage).Single(c => c.Name == "chkWithFixRafterDist")).Checked = true;
                        fields.AddRange(ProgramWindow.AllControls(node.DialogPage).Where(c => named.Contains(c.Name)).Select(c => c.Text));
                        cut.AddRange(ProgramWindow.AllControls(node.DialogPage).OfType<Label>().Where(l => (node.DialogPage is JampSillPropertiesPage || l.Name == "lblMaxDistance") && TextRenderer.MeasureText(l.Text, l.Font).Width > l.Width).Select(l => l.Text));
                        foreach (ComboBox box in ProgramWindow.AllControls(node.DialogPage).OfType<ComboBox>())
                            if (box is RoofSectionTypeComboBox)
                                types.AddRange(box.Items.Cast<Torvolio.CyGUI.Controls.ImageComboBoxItem>().Select(i => i.Text));
                            else if (box.Name == "cboTransferHeight")
                                heights.AddRange(box.Items.Cast<string>());
                    }
                    return ProgramWindow.AllControls(form).OfType<Button>().First(b => b.Text == "Cancel");
                }, () => window.InvokeToolClickEvent("EditProperties")));
                Assert.Equal(Enumerable.Range(1, 4).SelectMany(i => new[] { "Roof section " + i, "Jamb sill", "Inferior purlin" }),
                    names.SkipWhile(n => !n.StartsWith("Roof section")));
                Assert.Equal(new[] { "Manual", "Free timber construction", "Fixed distance", "Rafter distance", "Purlin height", "Always visible", "Distance" }, fields.Distinct());
                Assert.Empty(cut);
                Assert.Equal(new[] { "Pitched roof", "Flat roof", "Shed roof", "Shed roof, high side", "Gable", "Shed roof gable" }, types.Distinct());
                Assert.NotEmpty(heights);
                Assert.All(heights, h => Assert.Matches(@"^[0-9.]+ \((eaves|crease|sprocket)\)$", h));
            });
        }

        /// <summary>The pages of a dialog's page tree, depth first.</summary>
        static IEnumerable<CyUserDialogPage> Pages(CyPageNodeCollection nodes)
        {
            foreach (CyPageNode node in nodes)
            {
                yield return node.DialogPage;
                foreach (CyUserDialogPage page in Pages(node.PageNodes))
                    yield return page;
            }
        }

        /// <summary>The timber list of a hipped roof, exported to PDF, lists the roof's beams: its ridge purlin and its
        /// four hip rafters.</summary>
        [Fact]
        public void TimberListOfARoofExportsItsBeams()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                ProgramWindow.Run(window =>
                {
                    Assert.NotNull(DrawRoof(window, out int pages));
                    // The window does not place the plug-in's menu entry yet: the command is started from the plug-in
                    // object the host created. The user leaves the file unopened and saves it as timber.pdf.
                    MethodInfo command = PlugIn.GetType().GetMethod("OnTimberListClick", BindingFlags.NonPublic | BindingFlags.Instance);
                    ProgramWindow.Answering(form =>
                    {
                        foreach (CheckBox launch in ProgramWindow.AllControls(form).OfType<CheckBox>().Where(c => c.Name == "chk_LaunchApp"))
                            launch.Checked = false;
                        return ProgramWindow.Confirm(form, folder, "timber.pdf");
                    }, () => command.Invoke(PlugIn, new object[] { CyApp.ActiveView, string.Empty }));
                });

                // the beams' rows: position | count | width | thickness | length | ... | name
                string[] lines = File.ReadAllLines(Path.Combine(folder, "timber.pdf"), Encoding.GetEncoding("ISO-8859-1"));
                // the roof construction extension builds the roof: its timber list names the hip rafters angle rafters
                Assert.Matches(@"^\(\s*\d+ \| \d+ \| \d+ \| 4 \| .*\| Angle rafter\) Tj T\*$", Assert.Single(lines, l => l.Contains("| Angle rafter)")));
                Assert.Matches(@"^\(\s*\d+ \| \d+ \| \d+ \| 1 \| .*\| " + Torvolio.CaltaRa.ResourceHelper.GetString("strRidgePurlin") + @"\) Tj T\*$",
                    Assert.Single(lines, l => l.Contains(Torvolio.CaltaRa.ResourceHelper.GetString("strRidgePurlin"))));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>The surfaces of a roof section that carry a surface (a verge carries none).</summary>
        static List<CyRoofSurface> Surfaces(BaseRoofSection section)
        {
            return section.FindChildren(typeof(BaseRoofSurface), true).Cast<BaseRoofSurface>().Where(s => s.RoofSurface != null)
                .Select(s => s.RoofSurface).ToList();
        }

        /// <summary>The pitch of a roof surface: the angle of its plane against the plan.</summary>
        static double Pitch(CyRoofSurface surface)
        {
            Vector3 a = surface.Points[0], b = surface.Points[1], c = surface.Points[surface.Points.Count - 1];
            Vector3 n = new Vector3((b.y - a.y) * (c.z - a.z) - (b.z - a.z) * (c.y - a.y), (b.z - a.z) * (c.x - a.x) - (b.x - a.x) * (c.z - a.z),
                (b.x - a.x) * (c.y - a.y) - (b.y - a.y) * (c.x - a.x));
            return Math.Acos(Math.Abs(n.z) / n.Length);
        }

        /// <summary>Edit/Properties on the selected roof, answered by <paramref name="edit"/> on the page of the given
        /// section, then OK.</summary>
        static void EditSection(Torvolio.ZenlaFen.MDIParent window, BaseRoofShape roof, int section, Action<RoofSectionPage> edit)
        {
            CyApp.ActiveDocument.SelectObject(roof, true);
            List<string> answered = ProgramWindow.Answering(form =>
            {
                EditPage((CyPageDialog)form, section, edit);
                return ProgramWindow.Confirm(form);
            }, () => window.InvokeToolClickEvent("EditProperties"));
            Assert.Single(answered);
        }

        /// <summary>The page of the given section chosen in a roof dialog and answered by <paramref name="edit"/>.</summary>
        static void EditPage(CyPageDialog dialog, int section, Action<RoofSectionPage> edit)
        {
            CyPageNode node = Nodes(dialog.PageContainer.PageNodes).Where(n => n.DialogPage is RoofSectionPage).ElementAt(section);
            dialog.PageContainer.SelectedPageNode = node;
            edit((RoofSectionPage)node.DialogPage);
        }

        static IEnumerable<CyPageNode> Nodes(CyPageNodeCollection nodes)
        {
            foreach (CyPageNode node in nodes)
            {
                yield return node;
                foreach (CyPageNode sub in Nodes(node.PageNodes))
                    yield return sub;
            }
        }

        /// <summary>A value typed into a numeric field of a page as a user types it (the field entered and left).</summary>
        static void Type(Control page, string field, double value)
        {
            TextBox box = ProgramWindow.AllControls(ProgramWindow.AllControls(page).First(c => c.Name == field)).OfType<TextBox>().Single();
            foreach (string focus in new[] { "OnEnter", "OnLeave" })
            {
                if (focus == "OnLeave")
                    box.Text = value.ToString(System.Globalization.CultureInfo.CurrentCulture);
                typeof(Control).GetMethod(focus, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(EventArgs) }, null)
                    .Invoke(box, new object[] { EventArgs.Empty });
            }
        }

        /// <summary>The roof's properties (Edit/Properties on the selected roof): a pitch of 30 degrees and a projection of
        /// 0.8 m typed on the front section's page are taken by OK (the dialog's other pages of the same roof data do not
        /// take the typing away first): the front surface lies at 30 degrees, its eaves 0.8 m before the wall, the side
        /// surfaces keep their 45 degrees. Undo gives the front surface back its pitch and overhang.</summary>
        [Fact]
        public void PitchAndOverhangTypedForASectionChangeItsSurfaceAndUndoTakesThemBack()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);
                Func<BaseRoofSection> front = () => roof.FindChildren(typeof(BaseRoofSection), false).Cast<BaseRoofSection>().First();
                Assert.Equal(Math.PI / 4, Pitch(Assert.Single(Surfaces(front()))), 6);
                EditSection(window, roof, 0, page =>
                {
                    Type(page, "numPitch", 30);
                    Type(page, "numProjection", 0.8);
                });

                CyRoofSurface surface = Assert.Single(Surfaces(front()));
                Assert.Equal(Math.PI / 6, Pitch(surface), 6);
                Assert.Equal(-0.8, surface.Points.Cast<Vector3>().Min(p => p.y), 6);
                Assert.All(roof.FindChildren(typeof(BaseRoofSection), false).Cast<BaseRoofSection>().Where(s => s != front()),
                    s => Assert.Equal(Math.PI / 4, Pitch(Assert.Single(Surfaces(s))), 6));

                window.InvokeToolClickEvent("Undo");
                roof = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false));
                surface = Assert.Single(Surfaces(front()));
                Assert.Equal(Math.PI / 4, Pitch(surface), 6);
                Assert.Equal(-0.5, surface.Points.Cast<Vector3>().Min(p => p.y), 6);
            });
        }

        /// <summary>The roof's wood dimensions (Edit/Properties on the selected roof): a ridge purlin 0.3 m high and hip
        /// rafters 0.2 m wide typed on the page are taken by OK into the roof's timber structure; Undo gives the ridge
        /// purlin and the hip rafters their cross sections back (the dialog works on a copy of the roof, so the roof's
        /// sections keep their values until OK), and the roof it puts back has its solids again, its timbers' too.</summary>
        [Fact]
        public void WoodDimensionsTypedForTheRoofChangeItsTimbersAndUndoTakesThemBack()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);
                Func<int, TimberPart> part = typ => Assert.Single(Timbers(Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false))), p => p.NodeRef.Typ == typ && (typ != 10008 || p.NodeRef.Name == Torvolio.CaltaRa.ResourceHelper.GetString("strRidgePurlin")));
                Assert.Equal(0.22, part(10008).Size.z, 6);
                Assert.Equal(0.12, part(10019).Size.y, 6);
                Vector3 min = (Vector3)Solids(roof).GetBounds().BoxMin.Clone(), max = (Vector3)Solids(roof).GetBounds().BoxMax.Clone();
                CyApp.ActiveDocument.SelectObject(roof, true);
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    CyPageDialog dialog = (CyPageDialog)form;
                    CyPageNode node = Nodes(dialog.PageContainer.PageNodes).Single(n => n.DialogPage is WoodDimensionsPage);
                    dialog.PageContainer.SelectedPageNode = node;
                    Type(node.DialogPage, "numRidgePurlinHeight", 0.3);
                    Type(node.DialogPage, "numRidgeValleyRafterWidth", 0.2);
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Single(answered);
                Assert.Equal(0.3, part(10008).Size.z, 6);
                Assert.Equal(0.2, part(10019).Size.y, 6);

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(0.22, part(10008).Size.z, 6);
                Assert.Equal(0.12, part(10019).Size.y, 6);
                Torvolio.CyVisu.Public.IBounds undone = Solids(Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false))).GetBounds();
                Assert.False(undone.Empty);
                Assert.True(min.GetDistanceTo(undone.BoxMin) < 1e-6 && max.GetDistanceTo(undone.BoxMax) < 1e-6, undone.BoxMin + " " + undone.BoxMax);
            });
        }

        /// <summary>The roof's eaves details (Edit/Properties on the selected roof): the cornice with a notched rafter chosen and a
        /// cornice 0.35 m high with a 0.025 m board typed are taken by OK: every rafter of the roof is notched 0.325 m from its head,
        /// the typed height less the board (it was the height less the board the roof had before).</summary>
        [Fact]
        public void ACorniceTypedInTheEavesDetailsSetsTheRaftersHeadDistance()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);
                CyApp.ActiveDocument.SelectObject(roof, true);
                Assert.Single(ProgramWindow.Answering(form =>
                {
                    CyPageDialog dialog = (CyPageDialog)form;
                    CyPageNode node = Nodes(dialog.PageContainer.PageNodes).First(n => n.DialogPage is EavesDetails);
                    dialog.PageContainer.SelectedPageNode = node;
                    ((RadioButton)ProgramWindow.AllControls(node.DialogPage).Single(c => c.Name == "optCornice1")).Checked = true;
                    Type(node.DialogPage, "numHeight", 0.35);
                    Type(node.DialogPage, "numBoardWidth", 0.025);
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties")));

                roof = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false));
                List<RoofCrease> creases = roof.RoofProps.RoofSections.Cast<RoofSection>().SelectMany(s => s.RoofCreases.Cast<RoofCrease>()).ToList();
                Assert.NotEmpty(creases);
                Assert.All(creases, c => Assert.Equal(0.325, c.Rafter.HeadDistance, 6));
            });
        }

        /// <summary>The roof's properties (Edit/Properties on the selected roof): the wood dimensions page shows the common
        /// purlins' own width (0.12 m, not the rafters' 0.08 m), and "With common purlin" unticked on the wood construction
        /// page takes the common purlins out of the roof's timber structure on OK, leaving the ridge purlin; Undo puts them
        /// back.</summary>
        [Fact]
        public void CommonPurlinsSwitchedOffInTheRoofsPropertiesLeaveItsTimbersAndUndoPutsThemBack()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);
                // the roof construction extension builds the roof: its timber list names the common purlins centre purlins
                string common = Torvolio.CaltaRa.ResourceHelper.GetString("strCentrePurlin");
                Func<List<string>> names = () => Timbers(Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false)))
                    .SelectMany(p => Enumerable.Repeat(p.NodeRef.Name, p.Cnt)).ToList();
                Assert.Equal(4, names().Count(n => n == common));
                string shownWidth = null;
                CyApp.ActiveDocument.SelectObject(roof, true);
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    CyPageDialog dialog = (CyPageDialog)form;
                    CyPageNode dimensions = Nodes(dialog.PageContainer.PageNodes).Single(n => n.DialogPage is WoodDimensionsPage);
                    dialog.PageContainer.SelectedPageNode = dimensions;
                    shownWidth = ProgramWindow.AllControls(ProgramWindow.AllControls(dimensions.DialogPage).First(c => c.Name == "numCommonPurlinWidth")).OfType<TextBox>().Single().Text;
                    CyPageNode construction = Nodes(dialog.PageContainer.PageNodes).Single(n => n.DialogPage is WoodConstructionPage);
                    dialog.PageContainer.SelectedPageNode = construction;
                    ProgramWindow.AllControls(construction.DialogPage).OfType<CheckBox>().Single(c => c.Name == "chkWithCommonPurlin").Checked = false;
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Single(answered);
                Assert.Equal(0.12, double.Parse(shownWidth, System.Globalization.CultureInfo.CurrentCulture), 6);
                Assert.DoesNotContain(common, names());
                Assert.Contains(Torvolio.CaltaRa.ResourceHelper.GetString("strRidgePurlin"), names());

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(4, names().Count(n => n == common));
            });
        }

        /// <summary>A roof window placed by its buttons on the front surface of a drawn roof, its properties (Edit/Properties
        /// on the selected window) given a width of 1.2 m: after OK the window is as wide and the roof keeps its hole for
        /// it, as wide as the window now; Undo gives the window its width of 1 m back and leaves it in the roof with its
        /// hole.</summary>
        [Fact]
        public void ARoofWindowWidenedInItsDialogKeepsItsHoleAndUndoTakesTheWidthBack()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofWindow roofWindow = PlaceRoofWindow(window);
                Document doc = CyApp.ActiveDocument;
                Func<List<Vector3>> hole = () => Assert.Single(Assert.Single(doc.FindBaseObjectsByType<BaseRoofShape>(false)).FindChildren(typeof(BaseRoofSurface), true)
                    .Cast<BaseRoofSurface>().Where(s => s.RoofSurface != null && s.RoofSurface.Holes != null).SelectMany(s => s.RoofSurface.Holes.Cast<Torvolio.CyMath.Geo3D.Poly3>()))
                    .Points.Cast<Vector3>().ToList();
                double before = hole().Max(p => p.x) - hole().Min(p => p.x);
                Assert.Equal(1.0, roofWindow.Width, 6);

                doc.SelectObject(roofWindow, true);
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    CyPageDialog dialog = (CyPageDialog)form;
                    CyPageNode node = Nodes(dialog.PageContainer.PageNodes).Single(n => n.DialogPage is Openings.RoofWindowPropertiesPage);
                    dialog.PageContainer.SelectedPageNode = node;
                    Type(node.DialogPage, "edtWidth", 1.2);
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Single(answered);
                Assert.Equal(1.2, Assert.Single(doc.FindBaseObjectsByType<BaseRoofWindow>(false, null).Cast<BaseRoofWindow>()).Width, 6);
                Assert.Equal(before + 0.2, hole().Max(p => p.x) - hole().Min(p => p.x), 6);

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(1.0, Assert.Single(doc.FindBaseObjectsByType<BaseRoofWindow>(false, null).Cast<BaseRoofWindow>()).Width, 6);
                Assert.Equal(before, hole().Max(p => p.x) - hole().Min(p => p.x), 6);
            });
        }

        /// <summary>A roof window placed by its buttons on the front surface of a drawn roof.</summary>
        static BaseRoofWindow PlaceRoofWindow(Torvolio.ZenlaFen.MDIParent window)
        {
            Assert.NotNull(DrawRoof(window, out int pages));
            window.InvokeToolClickEvent("099b6712-d9be-4395-b819-d6535407663d");
            window.InvokeToolClickEvent("01637c14-2f42-46b2-862f-938380843f0c");
            Assert.Equal(Tool.Result.Ok, ProgramWindow.Point(5, 1.5));
            ProgramWindow.Key((Control)CyApp.ActiveView, Keys.Escape);
            return Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofWindow>(false, null).Cast<BaseRoofWindow>());
        }

        /// <summary>A roof window's properties (Edit/Properties on the selected window), opened twice: Parapet height chosen
        /// enables the parapet height field and OK holds the window at the height it shows; 0.5 m more typed there the
        /// second time raises the window 0.5 m. The Top reveal side enables Always horizontal. (The field and the check box
        /// stayed disabled: the page compared the choices with values of their own.) Its page list reads Top view for the
        /// top view page (it read "Roof window rep top view"), whose labels read Line properties and Fill properties, whole
        /// (they read "Top view line props", cut, and "Top view fill props").</summary>
        [Fact]
        public void ARoofWindowsParapetHeightChosenInItsDialogTakesTheHeightTypedThere()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofWindow roofWindow = PlaceRoofWindow(window);
                List<string> enabled = new List<string>(), titles = new List<string>();
                double[] z = new double[2];
                for (int pass = 0; pass < 2; pass++)
                {
                    CyApp.ActiveDocument.SelectObject(roofWindow, true);
                    Assert.Single(ProgramWindow.Answering(form =>
                    {
                        CyPageDialog dialog = (CyPageDialog)form;
                        titles.AddRange(Nodes(dialog.PageContainer.PageNodes).Select(n => n.Text));
                        dialog.PageContainer.SelectedPageNode = Nodes(dialog.PageContainer.PageNodes).Single(n => n.DialogPage is Openings.RoofWindowRepTopViewPage);
                        titles.AddRange(ProgramWindow.AllControls(dialog.PageContainer.SelectedPageNode.DialogPage).OfType<Label>()
                            .Select(l => l.Text + (TextRenderer.MeasureText(l.Text, l.Font).Width > l.Width ? " cut" : "")));
                        CyPageNode node = Nodes(dialog.PageContainer.PageNodes).Single(n => n.DialogPage is Openings.RoofWindowPropertiesPage);
                        dialog.PageContainer.SelectedPageNode = node;
                        List<Control> controls = ProgramWindow.AllControls(node.DialogPage).ToList();
                        controls.OfType<RadioButton>().Single(r => r.Text == "Parapet height").PerformClick();
                        ((ComboBox)controls.Single(c => c.Name == "cboRevealSide")).SelectedItem = "Top";
                        enabled.AddRange(controls.Where(c => c.Enabled && (c.Name == "edtParapetHeight" || c.Name == "chkAlwaysHorizontal")).Select(c => c.Name));
                        Type(node.DialogPage, "edtParapetHeight", ((Torvolio.CyGUI.Controls.NumericEditor)controls.Single(c => c.Name == "edtParapetHeight")).Value + 0.5 * pass);
                        return ProgramWindow.Confirm(form);
                    }, () => window.InvokeToolClickEvent("EditProperties")));
                    roofWindow = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofWindow>(false, null).Cast<BaseRoofWindow>());
                    z[pass] = roofWindow.Transformation.ExtractTranslate().z;
                }
                Assert.Equal(new[] { "chkAlwaysHorizontal", "edtParapetHeight", "chkAlwaysHorizontal", "edtParapetHeight" }, enabled);
                Assert.Equal(z[0] + 0.5, z[1], 6);
                Assert.Equal(new[] { "Roof window", "Opening properties", "Top view", "Line properties", "Fill properties" }, titles.Distinct());
            });
        }

        /// <summary>Section types chosen on the section pages of the new roof's dialog give the roof placed its shape: a
        /// mono pitch front, the back its high side and the ends its gables make a mono pitch roof whose one surface, the
        /// front's, lies at 45 degrees; four flat sides make a flat roof of one level surface.</summary>
        [Fact]
        public void AMonoPitchOrFlatRoofChosenInTheNewRoofsDialogIsPlaced()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages, RoofSectionType.MonoPitch, RoofSectionType.GableShed,
                    RoofSectionType.MonoPitchReverse, RoofSectionType.GableShed);
                Assert.NotNull(roof);
                List<List<CyRoofSurface>> surfaces = roof.FindChildren(typeof(BaseRoofSection), false).Cast<BaseRoofSection>().Select(Surfaces).ToList();
                Assert.Equal(Math.PI / 4, Pitch(Assert.Single(surfaces[0])), 6);
                Assert.All(surfaces.Skip(1), Assert.Empty);

                roof = DrawRoof(window, out pages, RoofSectionType.Flat, RoofSectionType.Flat, RoofSectionType.Flat, RoofSectionType.Flat);
                Assert.NotNull(roof);
                CyRoofSurface flat = Assert.Single(roof.FindChildren(typeof(BaseRoofSection), false).Cast<BaseRoofSection>().SelectMany(Surfaces));
                Assert.Equal(0.0, Pitch(flat), 6);
            });
        }

        /// <summary>A roof section turned into a gable on its page (the section type chosen in its list) stands as a verge
        /// with no surface; the roof's properties show it as a gable again, and "roof" chosen there makes it a hipped
        /// section with its surface again.</summary>
        [Fact]
        public void ASectionTurnedIntoAGableIsTurnedBackIntoAHip()
        {
            ProgramWindow.Run(window =>
            {
                BaseRoofShape roof = DrawRoof(window, out int pages);
                Func<BaseRoofSection> right = () => roof.FindChildren(typeof(BaseRoofSection), false).Cast<BaseRoofSection>().ElementAt(1);
                Func<RoofSectionPage, RoofSectionTypeComboBox> types = page => ProgramWindow.AllControls(page).OfType<RoofSectionTypeComboBox>().Single();
                Func<RoofSectionPage, RoofSectionType, int> entry = (page, type) => types(page).Items.Cast<Torvolio.CyGUI.Controls.ImageComboBoxItem>()
                    .ToList().FindIndex(i => (RoofSectionType)i.Tag == type);
                Assert.Single(Surfaces(right()));
                EditSection(window, roof, 1, page => types(page).SelectedIndex = entry(page, RoofSectionType.Gable));
                Assert.Empty(Surfaces(right()));
                Assert.Equal(3, roof.FindChildren(typeof(BaseRoofSurface), true).Cast<BaseRoofSurface>().Count(s => s.RoofSurface != null));

                EditSection(window, roof, 1, page =>
                {
                    Assert.Equal(entry(page, RoofSectionType.Gable), types(page).SelectedIndex);
                    types(page).SelectedIndex = entry(page, RoofSectionType.Roof);
                });
                CyRoofSurface hip = Assert.Single(Surfaces(right()));
                Assert.Equal(Math.PI / 4, Pitch(hip), 6);
            });
        }

        /// <summary>A roof file of the XML import (SDS) written with a dot as decimal separator, its sections at the corners
        /// of a 10.5 m x 8 m plan, opened on a machine with German number format: the imported roof lies over 10.5 m, not
        /// over 105 m.</summary>
        [Fact]
        public void AnXmlRoofFileOpenedUnderAGermanNumberFormatKeepsItsDecimals()
        {
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            string crease = "<crease overhang=\"0.5\" pitch=\"45\" height=\"0\"/>";
            File.WriteAllText(file, "<root><roof>" + string.Join("", new[] { "0\" y=\"0", "10.5\" y=\"0", "10.5\" y=\"8", "0\" y=\"8" }
                .Select(at => "<section x=\"" + at + "\">" + crease + "</section>")) + "</roof></root>");
            System.Globalization.CultureInfo culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            try
            {
                ProgramWindow.Run(window =>
                {
                    ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                    window.InvokeToolClickEvent("New2DView");
                    System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                    ProgramWindow.ChoosingFile(file, () => PlugIn.GetType().GetMethod("OnXML_Import_Click_SDS", BindingFlags.NonPublic | BindingFlags.Instance)
                        .Invoke(PlugIn, new object[] { CyApp.ActiveView, null }));
                    System.Threading.Thread.CurrentThread.CurrentCulture = culture;
                    BaseRoofShape roof = Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false).Cast<BaseRoofShape>());
                    double right = roof.FindChildren(typeof(BaseRoofSection), false).Cast<BaseRoofSection>()
                        .Max(s => s.SectionProperties.Data.ReferenceEdge.p1.x);
                    Assert.Equal(10.5, right, 6);
                });
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
                File.Delete(file);
            }
        }
    }
}
