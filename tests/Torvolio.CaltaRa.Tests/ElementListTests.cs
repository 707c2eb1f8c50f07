/*
 * Checks that the model's unique list types, from elements and walls to materials, stories,
 * buildings and apartments, reject a range holding one item twice while still taking a null and a
 * range from a plain list. One generic helper runs the same sequence against each list type inside
 * a running program window with a new document.
 */
using System;
using System.Collections;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CaltaRa.Tests
{
    /// <summary>The model's element, node and material lists.</summary>
    public class ElementListTests
    {
        /// <summary>A unique list refuses a range that holds the same item twice and stays empty; holding a null, it
        /// takes another list of the item, whose spare slots are no items of it.</summary>
        static void RefusesAnItemTwice<L, T>(L list, L more, T item, Action<L, T[]> addArray, Action<L, L> addList) where L : IList
        {
            // The two-item array holds a duplicate, so AddRange throws NotSupportedException.
            Assert.Throws<NotSupportedException>(() => addArray(list, new[] { item, item }));
            // Nothing of the refused range stays behind, not even its first item.
            Assert.Equal(0, list.Count);
            // A null is accepted by the unique list.
            list.Add(null);
            more.Add(item);
            // The list overload adds only the one item held by more, so the count of 2 is the null
            // plus that item.
            addList(list, more);
            Assert.Equal(2, list.Count);
        }

        /// <summary>The unique element, wall, terrain form, story, building, apartment and material lists.</summary>
        [Fact]
        public void AUniqueListRefusesARangeThatHoldsAnItemTwice()
        {
            // Run supplies the program window, and NewDocument gives the story whose document,
            // building and props build every item below.
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                Document doc = story.Document;
                BasePropertiesCollList props = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)WallType.Outer);
                var wall = new BaseWall(doc, story, new Vector3(0, 0, 0), new Vector3(5, 0, 0), 0, 0, props);
                var point = new TerrainFormHeightPoint(doc, new TerrainFormHeightPointProperties());
                // Each call pairs a unique list with a plain one of the same type, and its two
                // lambdas call AddRange once with an array and once with a list.
                RefusesAnItemTwice(new AECElementList { IsUnique = true }, new AECElementList(), (IAECElement)wall, (l, a) => l.AddRange(a), (l, m) => l.AddRange(m));
                RefusesAnItemTwice(new BaseWallList { IsUnique = true }, new BaseWallList(), wall, (l, a) => l.AddRange(a), (l, m) => l.AddRange(m));
                RefusesAnItemTwice(new BaseTerrainShaperList { IsUnique = true }, new BaseTerrainShaperList(), (BaseTerrainShaper)point, (l, a) => l.AddRange(a), (l, m) => l.AddRange(m));
                RefusesAnItemTwice(new AECModelNodeList { IsUnique = true }, new AECModelNodeList(), (IAECModelNode)story, (l, a) => l.AddRange(a), (l, m) => l.AddRange(m));
                RefusesAnItemTwice(new AECMaterialList { IsUnique = true }, new AECMaterialList(), (IAECMaterial)new AECMaterial("Brick"), (l, a) => l.AddRange(a), (l, m) => l.AddRange(m));
                RefusesAnItemTwice(new AECMaterialCategoryList { IsUnique = true }, new AECMaterialCategoryList(), new AECMaterialCategory("Walls"), (l, a) => l.AddRange(a), (l, m) => l.AddRange(m));
                RefusesAnItemTwice(new StoryList { IsUnique = true }, new StoryList(), story, (l, a) => l.AddRange(a), (l, m) => l.AddRange(m));
                RefusesAnItemTwice(new BuildingList { IsUnique = true }, new BuildingList(), story.Building, (l, a) => l.AddRange(a), (l, m) => l.AddRange(m));
                // The apartment is made fresh on the story's building, while the story and
                // building themselves come from the new document.
                RefusesAnItemTwice(new ApartmentList { IsUnique = true }, new ApartmentList(), new BApartment(doc, new ApartmentProperties(), story.Building), (l, a) => l.AddRange(a), (l, m) => l.AddRange(m));
            });
        }
    }
}
