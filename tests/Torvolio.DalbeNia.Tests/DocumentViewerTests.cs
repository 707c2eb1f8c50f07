using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using ToolStrip = System.Windows.Forms.ToolStrip;
using ToolStripItem = System.Windows.Forms.ToolStripItem;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.DalbeNia.Tests
{
    public class DocumentViewerTests
    {
        internal static IEnumerable<UltraTreeNode> Below(UltraTreeNode node) =>
            node.Nodes.Cast<UltraTreeNode>().SelectMany(child => new[] { child }.Concat(Below(child)));

        internal static UltraTree Tree(DocumentViewer viewer) =>
            (UltraTree)typeof(DocumentViewer).GetField("tree", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(viewer);

        /// <summary>A node of the document made active and the explorer's tool clicked: on its toolbar, else in the
        /// tree's context menu; the forms it opens are answered with OK.</summary>
        internal static void Click(DocumentViewer viewer, Document doc, object tag, string key)
        {
            Click(viewer, doc, tag, key, form => ProgramWindow.AllControls(form).OfType<System.Windows.Forms.Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "OK"));
        }

        /// <summary>The same, the forms answered by <paramref name="answer"/>.</summary>
        internal static void Click(DocumentViewer viewer, Document doc, object tag, string key, System.Func<System.Windows.Forms.Form, System.Windows.Forms.Button> answer)
        {
            UltraTree tree = Tree(viewer);
            tree.ActiveNode = new[] { tree.Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc) }
                .SelectMany(n => new[] { n }.Concat(Below(n))).First(n => n.Tag == tag);
            System.Windows.Forms.Application.DoEvents();
            ToolStripItem item = ProgramWindow.AllControls(viewer).OfType<ToolStrip>().SelectMany(s => s.Items.Cast<ToolStripItem>())
                .FirstOrDefault(i => i.Tag is ToolBase t && t.Key == key && i.Available);
            if (item == null)
            {
                tree.ContextMenuStrip.Show(tree, System.Drawing.Point.Empty);
                item = tree.ContextMenuStrip.Items.Cast<ToolStripItem>().First(i => i.Tag is ToolBase t && t.Key == key);
                tree.ContextMenuStrip.Close();
            }
            ProgramWindow.Answering(answer, item.PerformClick);
        }

        /// <summary>A document of File/New is listed in the window's document viewer: its node holds the building,
        /// its story and the story's foil, and the document's shell foil.</summary>
        [Fact]
        public void ANewDocumentIsListedWithItsModelAndFoils()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BBuilding building = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single();
                BStory story = building.Stories.Cast<BStory>().Single();

                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                UltraTree tree = (UltraTree)typeof(DocumentViewer).GetField("tree", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(viewer);
                UltraTreeNode docNode = tree.Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc);
                List<object> tags = Below(docNode).Select(node => node.Tag).ToList();
                Assert.Contains(building, tags);
                Assert.Contains(story, tags);
                Assert.Contains(story.CurrentFoil, tags);
                Assert.Contains(doc.FoilShell, tags);
            });
        }

        /// <summary>A new foil made in the explorer (its dialog answered OK) is the active one; Set current on the
        /// story's first foil makes that one active, and hiding it (its check box cleared) hands the activation to
        /// the new foil, which is shown: a line drawn with the 2D graphics' Line tool goes into the new foil, not
        /// into the hidden one.</summary>
        [Fact]
        public void HidingTheCurrentFoilMakesAShownFoilTheOneDrawnOn()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Document doc = Application.ActiveDocument;
                BStory story = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
                BFoil first = story.CurrentFoil;
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                Click(viewer, doc, story, "NewFoil");
                BFoil added = story.Foils.BaseObjectList.Cast<BFoil>().Single(f => f != first);
                Assert.Same(added, Application.ActiveFoil);

                Click(viewer, doc, first, "SetCurrent");
                Assert.Same(first, Application.ActiveFoil);
                Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).Single(n => n.Tag == first).CheckedState = System.Windows.Forms.CheckState.Unchecked;
                Assert.Same(added, Application.ActiveFoil);

                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "2D Graphics").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Line").Key);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(3, 0);
                ProgramWindow.Key(window.ActiveMdiChild, System.Windows.Forms.Keys.Escape);
                Assert.Single(added.BaseObjectList.Cast<object>(), o => o.GetType().Name == "BaseLine");
                Assert.Empty(first.BaseObjectList.Cast<object>());
            });
        }

        /// <summary>The explorer's Delete on a story of a building with three stories: the building keeps the two
        /// others, the document no longer holds the story nor its foils, the tree no longer lists it and the
        /// environment still lists the building once.</summary>
        [Fact]
        public void DeletingAStoryInTheExplorerRemovesItOnce()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BEnvironment env = AECManager.GetEnvironment(doc);
                BBuilding building = env.Buildings.Cast<BBuilding>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                UltraTree tree = Tree(viewer);
                System.Func<UltraTreeNode> docNode = () => tree.Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc);
                System.Action<object, string> click = (tag, key) => Click(viewer, doc, tag, key);
                click(building, "NewStoryAbove");
                click(building, "NewStoryAbove");
                Assert.Equal(3, building.Stories.Count);
                BStory story = building.Stories.Cast<BStory>().First();
                List<BFoil> foils = story.Foils.BaseObjectList.Cast<BFoil>().ToList();

                click(story, "Delete");
                Assert.Equal(2, building.Stories.Count);
                Assert.DoesNotContain(story, building.Stories.Cast<BStory>());
                Assert.Null(doc.FindBaseObjectByGuid(story.ObjectGuid));
                Assert.NotEmpty(foils);
                Assert.Empty(foils.Where(foil => doc.DocumentGroup.BaseObjectList.Contains(foil)));
                Assert.DoesNotContain(story, Below(docNode()).Select(node => node.Tag));
                Assert.Equal(new[] { building }, env.Buildings.Cast<BBuilding>());
            });
        }

        /// <summary>The explorer's Delete on a second building (New building on the document): the environment keeps
        /// the first, and the document holds neither the building's story nor its foils; Undo brings them back.</summary>
        [Fact]
        public void DeletingABuildingInTheExplorerTakesItsStoriesAndFoilsOut()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BEnvironment env = AECManager.GetEnvironment(doc);
                BBuilding first = env.Buildings.Cast<BBuilding>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                Click(viewer, doc, doc, "NewBuilding");
                BBuilding building = env.Buildings.Cast<BBuilding>().Single(b => b != first);
                BStory story = building.Stories.Cast<BStory>().Single();
                List<BFoil> foils = story.Foils.BaseObjectList.Cast<BFoil>().ToList();
                Assert.NotEmpty(foils);

                Click(viewer, doc, building, "Delete");
                Assert.Equal(new[] { first }, env.Buildings.Cast<BBuilding>());
                Assert.Null(doc.FindBaseObjectByGuid(building.ObjectGuid));
                Assert.Null(doc.FindBaseObjectByGuid(story.ObjectGuid));
                Assert.Empty(foils.Where(foil => doc.DocumentGroup.BaseObjectList.Contains(foil)));

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(new[] { first, building }, env.Buildings.Cast<BBuilding>());
                Assert.Same(story, doc.FindBaseObjectByGuid(story.ObjectGuid));
                Assert.All(foils, foil => Assert.Contains(foil, doc.DocumentGroup.BaseObjectList.Cast<BFoil>()));
            });
        }

        /// <summary>Undo after the explorer's Delete on a story: the story is back in its building at its place,
        /// with its foils in the document and its node in the tree; Redo takes it out of both again.</summary>
        [Fact]
        public void UndoAfterDeletingAStoryInTheExplorerPutsItBackInItsBuilding()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BBuilding building = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                Click(viewer, doc, building, "NewStoryAbove");
                List<BStory> stories = building.Stories.Cast<BStory>().ToList();
                BStory story = stories[0];
                List<BFoil> foils = story.Foils.BaseObjectList.Cast<BFoil>().ToList();
                Click(viewer, doc, story, "Delete");
                Assert.Equal(new[] { stories[1] }, building.Stories.Cast<BStory>());

                window.InvokeToolClickEvent("Undo");
                Assert.Same(story, doc.FindBaseObjectByGuid(story.ObjectGuid));
                Assert.Equal(stories, building.Stories.Cast<BStory>());
                Assert.NotEmpty(foils);
                Assert.All(foils, foil => Assert.Contains(foil, doc.DocumentGroup.BaseObjectList.Cast<BFoil>()));
                Assert.Contains(story, Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).Select(node => node.Tag));

                window.InvokeToolClickEvent("Redo");
                Assert.Equal(new[] { stories[1] }, building.Stories.Cast<BStory>());
                Assert.Empty(foils.Where(foil => doc.DocumentGroup.BaseObjectList.Contains(foil)));
            });
        }

        /// <summary>The explorer's Delete on a story's second layer, a line drawn on it (2D graphics' Line tool): the story,
        /// the document and the tree no longer hold it, the plan view no longer draws its line, and the layer drawn on
        /// is one the story keeps; Undo puts the layer back into its story and the tree and its line into the plan,
        /// Redo takes them out again.</summary>
        [Fact]
        public void UndoAfterDeletingALayerInTheExplorerPutsItBackInItsStory()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BStory story = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                ViewMan2D plan = (ViewMan2D)Application.ActiveViewMap.ViewMan;
                Click(viewer, doc, story, "NewFoil");
                BFoil added = story.Foils.BaseObjectList.Cast<BFoil>().Last();
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "2D Graphics").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Line").Key);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(3, 0);
                ProgramWindow.Key(window.ActiveMdiChild, System.Windows.Forms.Keys.Escape);
                BaseObject line = added.BaseObjectList.Cast<BaseObject>().Single();
                System.Func<bool> drawn = () => plan.ObjectV2DDictionary[line] != null;
                Assert.True(drawn());
                System.Func<IEnumerable<object>> listed = () => Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).Select(node => node.Tag);
                Click(viewer, doc, added, "Delete");
                Assert.DoesNotContain(added, story.Foils.BaseObjectList.Cast<BFoil>());
                Assert.DoesNotContain(added, doc.DocumentGroup.BaseObjectList.Cast<BFoil>());
                Assert.DoesNotContain(added, listed());
                Assert.False(drawn());
                Assert.Contains(Application.ActiveFoil, story.Foils.BaseObjectList.Cast<BFoil>());

                window.InvokeToolClickEvent("Undo");
                Assert.Contains(added, story.Foils.BaseObjectList.Cast<BFoil>());
                Assert.Contains(added, doc.DocumentGroup.BaseObjectList.Cast<BFoil>());
                Assert.Contains(added, listed());
                Assert.True(drawn());

                window.InvokeToolClickEvent("Redo");
                Assert.DoesNotContain(added, story.Foils.BaseObjectList.Cast<BFoil>());
                Assert.DoesNotContain(added, doc.DocumentGroup.BaseObjectList.Cast<BFoil>());
                Assert.DoesNotContain(added, listed());
                Assert.False(drawn());
            });
        }

        /// <summary>A layer with a line drawn on it (2D graphics' Line tool) renamed in the explorer (Rename, the name typed
        /// into its label and Enter), then Undo: the story, the tree and the active layer hold the layer that Undo put
        /// into the document, with its old name and the line, whose layer it is.</summary>
        [Fact]
        public void UndoAfterRenamingALayerInTheExplorerGivesTheStoryItsLayerBack()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Document doc = Application.ActiveDocument;
                BStory story = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
                BFoil foil = story.Foils.BaseObjectList.Cast<BFoil>().Single();
                string name = foil.Name;
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "2D Graphics").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Line").Key);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(3, 0);
                ProgramWindow.Key(window.ActiveMdiChild, System.Windows.Forms.Keys.Escape);
                BaseObject line = foil.BaseObjectList.Cast<BaseObject>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                Click(viewer, doc, foil, "Rename");
                System.Windows.Forms.TextBox label = ProgramWindow.AllControls(Tree(viewer)).OfType<System.Windows.Forms.TextBox>().Single(t => t.Visible);
                label.Text = "Ground floor walls";
                ProgramWindow.Key(label, System.Windows.Forms.Keys.Enter);
                Assert.Equal("Ground floor walls", foil.Name);

                window.InvokeToolClickEvent("Undo");
                BFoil undone = (BFoil)doc.FindBaseObjectByGuid(foil.ObjectGuid);
                Assert.Equal(name, undone.Name);
                Assert.Same(undone, story.Foils.BaseObjectList.Cast<BFoil>().Single());
                Assert.Same(undone, Application.ActiveFoil);
                Assert.Same(line, undone.BaseObjectList.Cast<BaseObject>().Single());
                Assert.Same(undone, line.Foil);
                Assert.Contains(undone, Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).Select(node => node.Tag));
            });
        }

        /// <summary>A story's height typed on its properties dialog (the explorer's Properties, OK), then Undo: the
        /// building's story has its old height and its layer, which names it as its story and is in the document, in the
        /// tree and the one drawn on; Redo gives the new height back with the layer still in the document.</summary>
        [Fact]
        public void UndoAfterChangingAStorysHeightKeepsItsLayer()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Document doc = Application.ActiveDocument;
                BBuilding building = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single();
                BStory story = building.Stories.Cast<BStory>().Single();
                BFoil foil = story.Foils.BaseObjectList.Cast<BFoil>().Single();
                double height = story.Height;
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                Click(viewer, doc, story, "Properties", form =>
                {
                    System.Windows.Forms.Control field = ProgramWindow.AllControls(form).FirstOrDefault(c => c.Name == "numHeight");
                    if (field == null)
                        return null;
                    System.Windows.Forms.TextBox box = ProgramWindow.AllControls(field).OfType<System.Windows.Forms.TextBox>().First();
                    Raise(box, "OnEnter");
                    box.Text = "3.1";
                    Raise(box, "OnLeave");
                    return ProgramWindow.Confirm(form);
                });
                Assert.Equal(3.1, story.Height, 6);

                window.InvokeToolClickEvent("Undo");
                BStory undone = building.Stories.Cast<BStory>().Single();
                Assert.Equal(height, undone.Height, 6);
                Assert.Same(foil, undone.Foils.BaseObjectList.Cast<BFoil>().Single());
                Assert.Same(undone, ((BFoilAEC)foil).Story);
                Assert.Contains(foil, doc.DocumentGroup.BaseObjectList.Cast<BFoil>());
                Assert.Same(foil, Application.ActiveFoil);
                Assert.Contains(foil, Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).Select(node => node.Tag));

                window.InvokeToolClickEvent("Redo");
                Assert.Equal(3.1, building.Stories.Cast<BStory>().Single().Height, 6);
                Assert.Contains(foil, doc.DocumentGroup.BaseObjectList.Cast<BFoil>());
            });
        }

        /// <summary>A building of three stories (New story above, twice), four walls drawn with the wall tool around a
        /// room on the middle one, which gets its ceiling, and copied onto the top one. The middle story's height typed
        /// as 3.1 on its properties dialog, the story above stretched in the dialog that follows: the story above starts
        /// at 5.9 and is 2.5 high, the walls follow their stories' heights and the ceiling the middle story's top. Undo
        /// gives back both stories, all walls and the ceiling as they were; Redo the new heights again.</summary>
        [Fact]
        public void UndoAfterChangingAStorysHeightGivesBackTheStoryAboveTheWallsAndTheCeiling()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Document doc = Application.ActiveDocument;
                BBuilding building = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                Click(viewer, doc, building, "NewStoryAbove");
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Wall").Key);
                window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<ToolBase>()
                    .First(t => t.SharedProps.Caption == "Point by point" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
                foreach (double[] p in new[] { new[] { 0.0, 0 }, new[] { 4.0, 0 }, new[] { 4.0, 4 }, new[] { 0.0, 4 }, new[] { 0.0, 0 } })
                    ProgramWindow.Point(p[0], p[1]);
                ProgramWindow.Key(window.ActiveMdiChild, System.Windows.Forms.Keys.Escape);
                ProgramWindow.Key(window.ActiveMdiChild, System.Windows.Forms.Keys.Escape);
                Click(viewer, doc, building, "NewStoryAbove");
                List<BStory> stories = building.Stories.Cast<BStory>().ToList();
                BStory middle = stories[1], top = stories[2];
                System.Func<BStory, double[]> walls = story => story.Foils.BaseObjectList.Cast<BFoil>().SelectMany(f => f.BaseObjectList.Cast<BaseObject>())
                    .OfType<Torvolio.CaltaRa.Elements.BaseWall>().Select(w => w.Height).ToArray();
                System.Func<double> ceiling = () => building.Stories.Cast<BStory>().ElementAt(1).GetCeiling().Transformation.ExtractTranslate().z;
                Assert.Equal(4, walls(middle).Length);
                Assert.NotEmpty(walls(top));
                double thickness = middle.GetCeiling().Thickness;
                Assert.Equal(5.6 - thickness, ceiling(), 6);

                Click(viewer, doc, middle, "Properties", form =>
                {
                    System.Windows.Forms.Control field = ProgramWindow.AllControls(form).FirstOrDefault(c => c.Name == "numHeight");
                    if (field != null)
                    {
                        System.Windows.Forms.TextBox box = ProgramWindow.AllControls(field).OfType<System.Windows.Forms.TextBox>().First();
                        Raise(box, "OnEnter");
                        box.Text = "3.1";
                        Raise(box, "OnLeave");
                    }
                    return ProgramWindow.Confirm(form);
                });
                Assert.Equal(5.9, top.Level, 6);
                Assert.Equal(2.5, top.Height, 6);
                Assert.All(walls(middle), h => Assert.Equal(3.1, h, 6));
                Assert.All(walls(top), h => Assert.Equal(2.5, h, 6));
                Assert.Equal(5.9 - thickness, ceiling(), 6);

                window.InvokeToolClickEvent("Undo");
                middle = building.Stories.Cast<BStory>().ElementAt(1);
                Assert.Equal(2.8, middle.Height, 6);
                Assert.Equal(5.6, top.Level, 6);
                Assert.Equal(2.8, top.Height, 6);
                Assert.All(walls(middle), h => Assert.Equal(2.8, h, 6));
                Assert.All(walls(top), h => Assert.Equal(2.8, h, 6));
                Assert.Equal(5.6 - thickness, ceiling(), 6);

                window.InvokeToolClickEvent("Redo");
                Assert.Equal(3.1, building.Stories.Cast<BStory>().ElementAt(1).Height, 6);
                Assert.Equal(5.9, top.Level, 6);
                Assert.All(walls(top), h => Assert.Equal(2.5, h, 6));
                Assert.Equal(5.9 - thickness, ceiling(), 6);
            });
        }

        /// <summary>A building renamed on its properties dialog (the explorer's Properties, OK), then Undo: the
        /// environment and the tree list the building once, with its old name, and its story names it as its building;
        /// Redo lists it once with the new name.</summary>
        [Fact]
        public void UndoAfterRenamingABuildingOnItsDialogListsItOnce()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BEnvironment env = AECManager.GetEnvironment(doc);
                BBuilding building = env.Buildings.Cast<BBuilding>().Single();
                string name = building.Props.ObjectName;
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                Click(viewer, doc, building, "Properties", form =>
                {
                    System.Windows.Forms.Control field = ProgramWindow.AllControls(form).FirstOrDefault(c => c.Name == "txtName");
                    if (field == null)
                        return null;
                    field.Text = "Main house";
                    return ProgramWindow.Confirm(form);
                });
                Assert.Equal("Main house", env.Buildings.Cast<BBuilding>().Single().Props.ObjectName);
                System.Func<IEnumerable<BBuilding>> listed = () =>
                    Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).Select(node => node.Tag).OfType<BBuilding>();

                window.InvokeToolClickEvent("Undo");
                BBuilding undone = env.Buildings.Cast<BBuilding>().Single();
                Assert.Equal(name, undone.Props.ObjectName);
                Assert.Same(undone, doc.FindBaseObjectByGuid(building.ObjectGuid));
                Assert.Equal(new[] { undone }, listed());
                Assert.Same(undone, undone.Stories.Cast<BStory>().Single().Building);

                window.InvokeToolClickEvent("Redo");
                Assert.Equal("Main house", env.Buildings.Cast<BBuilding>().Single().Props.ObjectName);
                Assert.Single(listed());
            });
        }

        /// <summary>A wall drawn on the story's first layer (the wall tool), selected, and moved with the window's
        /// "Move objects to foil" (the explorer's tool on the view toolbar) to a new layer chosen in its dialog: the new
        /// layer holds the wall; Undo puts it back on the first layer, which the story and the tree hold, and the plan
        /// draws it.</summary>
        [Fact]
        public void AWallMovedToAnotherLayerGoesBackWithUndo()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Document doc = Application.ActiveDocument;
                BStory story = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
                BFoil first = story.CurrentFoil;
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                Click(viewer, doc, story, "NewFoil");
                BFoil added = story.Foils.BaseObjectList.Cast<BFoil>().Single(f => f != first);
                Click(viewer, doc, first, "SetCurrent");
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Wall").Key);
                window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<ToolBase>()
                    .First(t => t.SharedProps.Caption == "Point by point" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                ProgramWindow.Key(window.ActiveMdiChild, System.Windows.Forms.Keys.Escape);
                ProgramWindow.Key(window.ActiveMdiChild, System.Windows.Forms.Keys.Escape);
                BaseObject wall = first.BaseObjectList.Cast<BaseObject>().Single(o => o.GetType().Name.EndsWith("Wall"));
                doc.SelectObject(wall, true);

                string move = bars.Toolbars["Window"].Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Move objects to foil").Key;
                ProgramWindow.Answering(form =>
                {
                    UltraTree layers = ProgramWindow.AllControls(form).OfType<UltraTree>().FirstOrDefault();
                    if (layers == null)
                        return null;
                    Below(layers.Nodes[0]).Single(n => n.Tag == added).CheckedState = System.Windows.Forms.CheckState.Checked;
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent(move));
                Assert.Same(added, wall.Foil);
                Assert.DoesNotContain(wall, first.BaseObjectList.Cast<BaseObject>());

                window.InvokeToolClickEvent("Undo");
                BFoil back = (BFoil)doc.FindBaseObjectByGuid(first.ObjectGuid);
                Assert.Same(back, wall.Foil);
                Assert.Contains(wall, back.BaseObjectList.Cast<BaseObject>());
                Assert.DoesNotContain(wall, ((BFoil)doc.FindBaseObjectByGuid(added.ObjectGuid)).BaseObjectList.Cast<BaseObject>());
                Assert.Contains(back, story.Foils.BaseObjectList.Cast<BFoil>());
                Assert.Contains(back, Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).Select(node => node.Tag));
                Assert.NotNull(((ViewMan2D)Application.ActiveViewMap.ViewMan).ObjectV2DDictionary[wall]);
            });
        }

        /// <summary>Raises a focus event of a control (OnEnter, OnLeave) as the window system raises it.</summary>
        static void Raise(System.Windows.Forms.Control control, string what)
        {
            typeof(System.Windows.Forms.Control).GetMethod(what, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { System.EventArgs.Empty });
        }
    }
}
