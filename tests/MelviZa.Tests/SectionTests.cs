using System.Collections.Generic;
using MelviZa.Core;
using MelviZa.Ifc;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Xunit;

namespace MelviZa.Tests
{
    public class SectionTests
    {
        /// <summary>
        /// The cut of a 0.3 x 2.5 wall comes as loose segments (any order and direction, one side in two
        /// collinear pieces); the chain builder turns them into the one closed heat area and merged outline lines.
        /// </summary>
        [Fact]
        public void SectionLinesBecomeOneClosedArea()
        {
            var cut = new List<Line2>
            {
                new Line2(0.3, 2.5, 0.0, 2.5),
                new Line2(0.0, 0.0, 0.3, 0.0),
                new Line2(0.0, 2.5, 0.0, 1.0),
                new Line2(0.3, 0.0, 0.3, 2.5),
                new Line2(0.0, 1.0, 0.0, 0.0),
            };
            var polys = new List<Poly2>();
            var lines = new List<Line2>();

            Assert.True(new LineChainBuilder(cut).Process(polys, lines));

            Assert.Single(polys);
            Assert.Equal(0.75, polys[0].Area, 6);
            // the two pieces of the left side are one outline line again
            Assert.Contains(lines, l => l.p1.x == 0.0 && l.p2.x == 0.0 && System.Math.Abs(l.p1.y - l.p2.y) == 2.5);
            Assert.DoesNotContain(lines, l => System.Math.Abs(l.p1.y - l.p2.y) == 1.5);
            Assert.False(new LineChainBuilder(new List<Line2>()).Process(polys, lines));
        }

        /// <summary>
        /// A cut with a loose segment before and after a closed 1 x 1 area: the area is still found, and each loose
        /// segment comes out once as a line.
        /// </summary>
        [Fact]
        public void LooseSegmentsAroundAClosedAreaAreKept()
        {
            var cut = new List<Line2>
            {
                new Line2(5.0, 5.0, 6.0, 5.0),
                new Line2(0.0, 0.0, 1.0, 0.0),
                new Line2(1.0, 0.0, 1.0, 1.0),
                new Line2(1.0, 1.0, 0.0, 1.0),
                new Line2(0.0, 1.0, 0.0, 0.0),
                new Line2(5.0, 8.0, 6.0, 8.0),
            };
            var polys = new List<Poly2>();
            var lines = new List<Line2>();

            Assert.True(new LineChainBuilder(cut).Process(polys, lines));

            Assert.Single(polys);
            Assert.Equal(1.0, System.Math.Abs(polys[0].Area), 6);
            Assert.Single(lines, l => l.p1.y == 5.0 && l.p2.y == 5.0);
            Assert.Single(lines, l => l.p1.y == 8.0 && l.p2.y == 8.0);
        }

        /// <summary>
        /// The model keeps its thermal material table and section data as XML; read back, an element's layer is
        /// found by its IFC data (name case-insensitive, thickness within 0.1 mm), not by another thickness.
        /// </summary>
        [Fact]
        public void MaterialTableAndSectionDataSurviveTheModelXml()
        {
            var table = new IfcThermalMaterialList
            {
                new IfcThermalMaterial { Name = "Mauerwerk", ElementKeyWord = IfcKeys.Entites.IfcWall, ElementType = "9812776A", Thickness = 0.24, Lambda = 0.56 },
                new IfcThermalMaterial { Name = "EPS", ElementKeyWord = IfcKeys.Entites.IfcWall, ElementType = "9812776A", Thickness = 0.12, Lambda = 0.035 },
            };

            IfcThermalMaterialList read = IfcThermalMaterialList.FromXmlString(table.GetXmlString());

            var probe = new IfcThermalMaterial { Name = "eps", ElementKeyWord = "IFCWALL", ElementType = "9812776A", Thickness = 0.12005 };
            Assert.Equal(0.035, read.FindItemSameIfcData(probe).Lambda);
            probe.Thickness = 0.1;
            Assert.Null(read.FindItemSameIfcData(probe));

            var section = new IfcSectionalProperties(1.0, 0.5, 0.75, 0.75, 0.2) { posNum = "3" };
            IfcSectionalProperties back = IfcSectionalProperties.FromXmlString(section.GetXmlString());
            Assert.Equal(0.5, back.sh2);
            Assert.Equal("3", back.posNum);
        }
    }
}
