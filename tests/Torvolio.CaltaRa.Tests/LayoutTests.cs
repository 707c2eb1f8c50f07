using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Xunit;

namespace Torvolio.CaltaRa.Tests
{
    public class LayoutTests
    {
        static BaseLayoutProperties Floor()
        {
            Model.Start();
            return new BaseLayoutProperties(typeof(BaseFloor), 0, true);
        }

        /// <summary>A floor's layout: its thickness is the sum of its layers; the bearing depth counts from the
        /// last layer back to the first that bears nothing.</summary>
        [Fact]
        public void ThicknessAndBearingDepthComeFromTheLayers()
        {
            BaseLayoutProperties layout = Floor();
            Assert.Equal(0.08, layout.Thickness, 9);
            Assert.Equal(0.0, layout.BearingDepth);
            layout.Layers[1].LoadBearing = true;
            Assert.Equal(0.04, layout.BearingDepth, 9);
            layout.Layers[0].LoadBearing = true;
            Assert.Equal(0.08, layout.BearingDepth, 9);
        }

        /// <summary>Growing adds the difference to the first layer, shrinking scales all layers alike.</summary>
        [Theory]
        [InlineData(0.1, 0.06, 0.04)]
        [InlineData(0.04, 0.02, 0.02)]
        public void AdjustingTheThickness(double thickness, double first, double second)
        {
            BaseLayoutProperties layout = Floor();
            layout.AdjustLayout(thickness);
            Assert.Equal(first, layout.Layers[0].Width, 9);
            Assert.Equal(second, layout.Layers[1].Width, 9);
        }

        /// <summary>Inserting and removing layers keeps one material per layer; a bad index is refused.</summary>
        [Fact]
        public void LayersAndMaterialsStayPaired()
        {
            BaseLayoutProperties layout = Floor();
            layout.InsertLayer(2);
            Assert.Equal(3, layout.Layers.Count);
            Assert.Equal(3, layout.Materials.Count);
            object second = layout.Materials[1];
            layout.RemoveLayer(0);
            Assert.Same(second, layout.Materials[0]);
            Assert.Equal(2, layout.Layers.Count);
            Assert.ThrowsAny<System.Exception>(() => layout.RemoveLayer(2));
            Assert.ThrowsAny<System.Exception>(() => layout.InsertLayer(3));
        }
    }
}
