/*
 * Each test starts the program's window with ProgramWindow.Run and, where it needs a document,
 * calls Model.NewDocument inside it to get the new document's single story; the window's tool
 * clicks and dialogs are then driven through that window. The tests check story levels and
 * heights, inserting and adding stories, the environment's undo copy, and levels at a plan
 * position. Load data is round-tripped through SerializationInfo and the non-public serialization
 * constructor, and a project owner through the first registered document writer and loader. Other
 * tests drive a room's area type selector by clicking its popup tree, and check a cloned river.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CaltaRa.Tests
{
    /// <summary>
    /// Tests that need the window pass a lambda to ProgramWindow.Run; the load data tests construct
    /// their objects directly.
    /// </summary>
    public class StoryTests
    {
        /// <summary>A new document's building has one story at its base level, and no roof: it is as high as it.</summary>
        [Fact]
        public void ANewDocumentHasOneStoryAtTheBuildingsBaseLevel()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                // The single story sits at the building's base level, so its level equals that
                // value.
                Assert.Equal(story.Building.Props.BaseLevel, story.Level);
                Assert.Equal(story.Height, story.Building.GetHeight());
            });
        }

        /// <summary>A story put in above the ground story lifts the stories above by its height.</summary>
        [Fact]
        public void AStoryPutInBetweenLiftsTheStoriesAbove()
        {
            ProgramWindow.Run(window =>
            {
                BStory ground = Model.NewDocument(window);
                BBuilding building = ground.Building;
                // The top story shares the ground story's properties, and its 2.8 matches the
                // ground story's height: it is added first, directly above ground.
                var top = new BStory(ground.Document, building, ground.Props, 2.8, true);
                building.AddStory(ground, top, true);
                var middle = new BStory(ground.Document, building, new StoryProperties { Height = 2.5 }, 2.8, true);
                // Lifts the stories above ground by the middle's 2.5 before the middle one is
                // added. That moves the top from 2.8 to 2.8 + 2.5 = 5.3, and the building's height
                // becomes 5.3 + 2.8 = 8.1.
                building.NewStoryRelocateAdjacent(ground, 2.5, true);
                building.AddStory(ground, middle, true);
                Assert.Equal(5.3, top.GetLowestLevel(), 9);
                Assert.Same(middle, building.GetAdjacentStory(top, false));
                Assert.Equal(8.1, building.GetHeight(), 9);
            });
        }

        /// <summary>A new story added above with no layer chosen to take over (all cleared in the new-story dialog)
        /// still becomes one of the building's stories.</summary>
        [Fact]
        public void ANewStoryWithoutLayersToTakeOverIsOneOfTheBuildingsStories()
        {
            ProgramWindow.Run(window =>
            {
                BStory ground = Model.NewDocument(window);
                BBuilding building = ground.Building;
                var transfer = new StoryTransferProperties(ground);
                // An empty list of layer GUIDs means no layer of the ground story is taken over
                // into the new story.
                transfer.FoilTransferGuids.Clear();
                // AddStory returns true once the story is added, and the new story becomes the
                // building's current story.
                Assert.True(building.AddStory(transfer));
                Assert.Equal(2, building.Stories.Count);
                Assert.Contains(building.CurrentStory, building.Stories.Cast<BStory>());
                Assert.Same(building.CurrentStory, building.GetAdjacentStory(ground, true));
            });
        }

        /// <summary>An environment without a terrain, as a new one is, can be copied for undo.</summary>
        [Fact]
        public void AnEnvironmentWithoutTerrainIsCopiedForUndo()
        {
            ProgramWindow.Run(window =>
            {
                BStory ground = Model.NewDocument(window);
                // A freshly built environment has no terrain, which is the case CloneUndo must
                // handle here.
                var environment = new BEnvironment(ground.Document);
                var copy = (BEnvironment)environment.CloneUndo();
                Assert.Null(copy.Terrain);
            });
        }

        /// <summary>Levels at a plan position with no room or ceiling there.</summary>
        [Theory]
        [InlineData(StoryLevelType.UnfinishedFloor, false, 0.0)]
        [InlineData(StoryLevelType.FinishedFloorEvenWithoutRoom, false, 0.08)]
        [InlineData(StoryLevelType.FinishedCeiling, true, 2.8)]
        public void LevelAtAPosition(StoryLevelType type, bool relative, double expected)
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                // Expected values: the unfinished floor at 0.0, the finished floor at the 0.08
                // preset even with no room there, and the ceiling relative to the story at its 2.8
                // height.
                story.Props.FloorHeightPreset = 0.08;
                story.Height = 2.8;
                Assert.Equal(expected, story.LevelAtPos(new Vector2(1, 1), type, relative), 9);
            });
        }

        /// <summary>Wind load data stored without its zone (an older file) keeps the default zone and still reads
        /// the terrain category and building height stored beside it.</summary>
        [Fact]
        public void WindLoadDataWithoutAZoneReadsTheRest()
        {
            var stored = new BaseWindLoadData { WindLoadZone = BaseWindLoadData.WindZone.WZ_3, WindLoadCategories = 4, BuildingHeight = 25 };
            var context = new StreamingContext(StreamingContextStates.File);
            var full = new SerializationInfo(typeof(BaseWindLoadData), new FormatterConverter());
            stored.GetObjectData(full, context);
            var info = new SerializationInfo(typeof(BaseWindLoadData), new FormatterConverter());
            // Copies every stored entry except WindLoadZone, so the info looks like data written
            // without a zone.
            foreach (SerializationEntry entry in full)
                if (entry.Name != "WindLoadZone")
                    info.AddValue(entry.Name, entry.Value, entry.ObjectType);
            // Calls the type's non-public (SerializationInfo, StreamingContext) constructor, as a
            // formatter would when reading the data.
            var read = (BaseWindLoadData)Activator.CreateInstance(typeof(BaseWindLoadData), BindingFlags.NonPublic | BindingFlags.Instance,
                null, new object[] { info, context }, null);
            Assert.Equal(BaseWindLoadData.WindZone.WZ_1, read.WindLoadZone);
            Assert.Equal(4, read.WindLoadCategories);
            Assert.Equal(25, read.BuildingHeight);
        }

        /// <summary>Snow load data stored with an altitude of 116.5 m reads it back as stored, not rounded.</summary>
        [Fact]
        public void SnowLoadDataKeepsItsAltitude()
        {
            // A fractional altitude such as 116.5 shows whether the value is rounded on the way
            // back.
            var stored = new BaseSnowLoadData { Altitude = 116.5 };
            var context = new StreamingContext(StreamingContextStates.File);
            var info = new SerializationInfo(typeof(BaseSnowLoadData), new FormatterConverter());
            stored.GetObjectData(info, context);
            // The same info that GetObjectData filled is passed to the non-public serialization
            // constructor.
            var read = (BaseSnowLoadData)Activator.CreateInstance(typeof(BaseSnowLoadData), BindingFlags.NonPublic | BindingFlags.Instance,
                null, new object[] { info, context }, null);
            Assert.Equal(116.5, read.Altitude);
        }

        /// <summary>A document's project owner, written and read back, keeps its customer number and discount, as a
        /// copy of it does.</summary>
        [Fact]
        public void AProjectOwnersCustomerNumberAndDiscountAreReadBack()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = Model.NewDocument(window).Document;
                // The owner data is taken from the document's data objects by its type, so the
                // values set on it end up in the written file.
                var owner = (ProjectOwnerAdressData)doc.DataObjects.GetTypedObject(typeof(ProjectOwnerAdressData));
                owner.CustomerNumber = "K-17";
                owner.Discount = 3;
                // The clone is checked before the file round trip.
                Assert.Equal("K-17", ((ProjectOwnerAdressData)owner.Clone()).CustomerNumber);
                // The first registered document writer; its first supported file type gives the
                // extension for the temporary file.
                IDocumentWriter writer = (IDocumentWriter)IOManager.IORegistry[CyFileType.Document].Writers[0];
                // A GUID in the name keeps runs from using the same temporary file.
                string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + writer.SupportedFileTypes[0].DefaultExtension);
                Assert.True(writer.Write(doc, file, true));
                // The loaded document is separate from doc, so the asserts below read the values
                // as they came back from the file.
                Document back = ((IDocumentLoader)IOManager.IORegistry[CyFileType.Document].Loaders[0]).Load(file, new EventHandlerList());
                File.Delete(file);
                owner = (ProjectOwnerAdressData)back.DataObjects.GetTypedObject(typeof(ProjectOwnerAdressData));
                Assert.Equal("K-17", owner.CustomerNumber);
                Assert.Equal(3, owner.Discount);
            });
        }

        /// <summary>In a room's dialog, an area type picked in the area page's list, then another set by the page, is
        /// highlighted as set when the list opens again, and picking the first once more sets it again.</summary>
        [Fact]
        public void ARoomsAreaTypePickedAgainAfterTheTypeWasSetIsTaken()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                var contour = new Poly2(4, true);
                contour.Points.AddRange(new[] { new Vector2(0, 0), new Vector2(0, 4), new Vector2(5, 4), new Vector2(5, 0) });
                var room = new BRoom(story.Document, story, contour, new WallSegmentList());
                // No undo step is recorded for adding the room.
                story.AddRoom(room, story.CurrentFoil, Document.UndoMode.None);
                // The room is selected so that EditProperties opens the room's dialog.
                story.Document.SelectObject(room, true);
                string picked = null, set = null, highlighted = null, entry = null;
                // The handler runs once the dialog shows; it works the controls, collects the
                // values and returns Cancel, so nothing is applied.
                ProgramWindow.Answering(form =>
                {
                    CyDialogPageContainer pages = ProgramWindow.AllControls(form).OfType<CyDialogPageContainer>().First();
                    // Walks the page node tree depth first, yielding each node and then its
                    // children.
                    IEnumerable<CyPageNode> Nodes(CyPageNodeCollection nodes) => nodes.Cast<CyPageNode>().SelectMany(n => new[] { n }.Concat(Nodes(n.PageNodes)));
                    // The area page is selected before the selector control is looked up below.
                    pages.SelectedPageNode = Nodes(pages.PageNodes).First(n => n.DialogPage is RoomAreaPropertiesPage);
                    RoomAreaTypeSelector selector = ProgramWindow.AllControls(form).OfType<RoomAreaTypeSelector>().Single();
                    var button = ProgramWindow.AllControls(selector).OfType<Infragistics.Win.Misc.UltraDropDownButton>().Single();
                    var tree = (TreeView)((Infragistics.Win.Misc.UltraPopupControlContainer)button.PopupItem).PopupControl;
                    // The tree's leaves are three levels deep (root, group, entry); the first two
                    // entries are taken.
                    TreeNode[] leaves = tree.Nodes.Cast<TreeNode>().SelectMany(r => r.Nodes.Cast<TreeNode>()).SelectMany(g => g.Nodes.Cast<TreeNode>()).Take(2).ToArray();
                    button.DropDown();
                    // The parent is expanded so the leaf has on-screen bounds that the click
                    // coordinates below can hit.
                    leaves[0].Parent.Expand();
                    ProgramWindow.Click(tree, leaves[0].Bounds.X + 5, leaves[0].Bounds.Y + 5);
                    picked = selector.Entry;
                    // Sets the second entry in code, as the page does, between the two picks of
                    // the first entry.
                    selector.Entry = set = (string)leaves[1].Tag;
                    button.DropDown();
                    // After the list is reopened, the selected node should be the one just set,
                    // not the one picked first.
                    highlighted = (string)tree.SelectedNode.Tag;
                    ProgramWindow.Click(tree, leaves[0].Bounds.X + 5, leaves[0].Bounds.Y + 5);
                    entry = selector.Entry;
                    return (Button)form.CancelButton;
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.NotNull(picked);
                Assert.Equal(set, highlighted);
                Assert.Equal(picked, entry);
            });
        }

        /// <summary>A copy of a river keeps the river's path, which it widens as the river does.</summary>
        [Fact]
        public void ACopiedRiverKeepsItsPath()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                // A river of width 2 along a 10 m path with two points.
                var props = new TerrainElementWaterProperties(true) { Style = TerrainElementWater.Style.River, Width = 2 };
                props.Poly.Points.AddRange(new[] { new Vector3(0, 0, 0), new Vector3(10, 0, 0) });
                var river = new TerrainElementWater(story.Document, props);
                var copy = (TerrainElementWater)river.Clone();
                Assert.Equal(2, copy.Props.Poly.PointCount);
                // The element polygon is built from the path widened by the river's width, so its
                // point count is compared between the original and the copy.
                Assert.Equal(river.ElementPolygon.PointCount, copy.ElementPolygon.PointCount);
            });
        }
    }
}
