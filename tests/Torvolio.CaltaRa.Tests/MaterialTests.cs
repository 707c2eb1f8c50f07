using Torvolio.CaltaRa.Materials;
using Xunit;

namespace Torvolio.CaltaRa.Tests
{
    public class MaterialTests
    {
        /// <summary>The database finds a material by name or token in any case, a category's own materials
        /// before its sub-categories'; CreateMaterial hands out a copy, the default material or nothing.</summary>
        [Fact]
        public void TheDatabaseLooksMaterialsUpByNameOrToken()
        {
            Model.Start();
            var db = new AECMaterialDatabase();
            var sub = new AECMaterialCategory("Walls", db.Root);
            db.Root.Children.Add(sub);
            var deep = new AECMaterial("Brick", "B1");
            sub.Materials.Add(deep);
            var top = new AECMaterial("Concrete", "brick");
            db.Root.Materials.Add(top);

            Assert.Same(top, db.FindMaterial("BRICK"));
            Assert.Same(deep, db.FindMaterial("b1"));
            Assert.Null(db.FindMaterial(""));

            AECMaterial copy = db.CreateMaterial("B1", false, false);
            Assert.NotSame(deep, copy);
            Assert.Equal("Brick", copy.Name);
            Assert.Null(db.CreateMaterial("Glass", false, false));
            Assert.Equal(ResourceHelper.GetString("strDefaultMaterialName"), db.CreateMaterial("Glass", false, true).Name);
        }
    }
}
