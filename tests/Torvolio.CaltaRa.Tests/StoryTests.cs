using System.Linq;
using Torvolio.CaltaRa.Model;
using Torvolio.CyMath;
using Xunit;

namespace Torvolio.CaltaRa.Tests
{
    public class StoryTests
    {
        /// <summary>A new document's building has one story at its base level; without roofs the building is as
        /// high as its stories.</summary>
        [Fact]
        public void ANewDocumentHasOneStoryAtTheBuildingsBaseLevel()
        {
            BStory story = Model.NewDocument();
            Assert.Equal(story.Building.Props.BaseLevel, story.Level);
            Assert.Equal(story.Height, story.Building.GetHeight());
        }

        /// <summary>A story inserted above starts on top of its source, one inserted below ends at its bottom.</summary>
        [Theory]
        [InlineData(true, 2.8, 1)]
        [InlineData(false, -2.5, 0)]
        public void AnInsertedStoryStandsOnOrUnderItsSource(bool above, double level, int index)
        {
            BStory story = Model.NewDocument();
            BBuilding building = story.Building;
            var transfer = new StoryTransferProperties(story) { Above = above };
            transfer.StoryProps.Height = 2.5;
            transfer.FoilTransferGuids.Clear();
            Assert.True(building.AddStory(transfer));
            BStory added = building.Stories.Cast<BStory>().Single(s => s != story);
            Assert.Equal(level, added.Level, 9);
            Assert.Equal(index, building.Stories.IndexOf(added));
            Assert.Same(added, building.GetAdjacentStory(story, above));
            Assert.Equal(5.3, building.GetHeight(), 9);
        }

        /// <summary>Levels a story gives at a plan position with no room or ceiling there.</summary>
        [Theory]
        [InlineData(StoryLevelType.UnfinishedFloor, false, 0.0)]
        [InlineData(StoryLevelType.FinishedFloor, true, 0.0)]
        [InlineData(StoryLevelType.FinishedFloorEvenWithoutRoom, false, 0.08)]
        [InlineData(StoryLevelType.FinishedCeiling, true, 2.8)]
        [InlineData(StoryLevelType.StoryTopLevel, false, 2.8)]
        public void LevelAtAPosition(StoryLevelType type, bool relative, double expected)
        {
            BStory story = Model.NewDocument();
            story.Props.FloorHeightPreset = 0.08;
            story.Height = 2.8;
            Assert.Equal(expected, story.LevelAtPos(new Vector2(1, 1), type, relative), 9);
        }
    }
}
