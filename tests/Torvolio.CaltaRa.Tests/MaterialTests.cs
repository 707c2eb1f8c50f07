using System;
using System.Linq;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Wiring;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Configuration;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CaltaRa.Tests
{
    /// <summary>Materials, layer build-ups and an element's quantities.</summary>
    public class MaterialTests
    {
        /// <summary>Lookup by name or token in any case, a category's own first; CreateMaterial gives a copy,
        /// the default or nothing.</summary>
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
            Assert.NotSame(deep, db.CreateMaterial("B1", false, false));
            Assert.Null(db.CreateMaterial("Glass", false, false));
            Assert.NotNull(db.CreateMaterial("Glass", false, true));
        }

        /// <summary>A material's dialog, as its selector button opens it, shows the material's page: a name typed in it
        /// and confirmed renames the material.</summary>
        [Fact]
        public void AMaterialsDialogRenamesItByItsPage()
        {
            ProgramWindow.Run(window =>
            {
                var brick = new AECMaterial("Brick", "B1");
                ProgramWindow.Answering(form =>
                {
                    ProgramWindow.AllControls(form).Single(c => c.Name == "edtName").Text = "Clinker";
                    return ProgramWindow.Confirm(form);
                }, () => brick.ShowDialog(window));
                Assert.Equal("Clinker", brick.Name);
            });
        }

        static BaseLayoutProperties Floor()
        {
            Model.Start();
            return new BaseLayoutProperties(typeof(BaseFloor), 0, true);
        }

        /// <summary>A floor's two layers: thickness sums them, bearing depth counts from the last back to the
        /// first that bears nothing; growing adds to the first layer, shrinking scales all.</summary>
        [Fact]
        public void ThicknessBearingDepthAndAdjusting()
        {
            BaseLayoutProperties layout = Floor();
            Assert.Equal(0.08, layout.Thickness, 9);
            Assert.Equal(0.0, layout.BearingDepth);
            layout.Layers[1].LoadBearing = true;
            Assert.Equal(0.04, layout.BearingDepth, 9);
            layout.AdjustLayout(0.1);
            Assert.Equal(0.06, layout.Layers[0].Width, 9);
            layout.AdjustLayout(0.05);
            Assert.Equal(0.03, layout.Layers[0].Width, 9);
            Assert.Equal(0.02, layout.Layers[1].Width, 9);
        }

        /// <summary>One material per layer through insert and remove; a bad index is refused.</summary>
        [Fact]
        public void LayersAndMaterialsStayPaired()
        {
            BaseLayoutProperties layout = Floor();
            layout.InsertLayer(2);
            Assert.Equal(3, layout.Materials.Count);
            object second = layout.Materials[1];
            layout.RemoveLayer(0);
            Assert.Same(second, layout.Materials[0]);
            Assert.ThrowsAny<Exception>(() => layout.RemoveLayer(2));
            Assert.ThrowsAny<Exception>(() => layout.InsertLayer(3));
        }

        /// <summary>A foundation on a story: its top at the story's top, its volume footprint times thickness.</summary>
        [Theory]
        [InlineData(FoundationType.Foundation, 0.8)]
        [InlineData(FoundationType.BasePlate, 0.4)]
        public void AFoundationsVolumeIsItsFootprintTimesItsThickness(FoundationType type, double thickness)
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                var props = new BasePropertiesCollList { new BaseFoundationProperties(type, true), new BaseLayoutProperties(typeof(BaseFoundation), 0, true) };
                var footprint = new Poly2 { Closed = true };
                footprint.Points.AddRange(new[] { new Vector2(0, 0), new Vector2(5, 0), new Vector2(5, 3), new Vector2(0, 3) });

                var slab = new BaseFoundation(story.Document, story.CurrentFoil, footprint, props);
                Assert.Equal(story.Height - thickness, slab.FoundationProps.Level, 9);
                Assert.Equal(15 * thickness, slab.GetVolume(), 6);
                Assert.Equal(15, slab.GetArea(), 6);
            });
        }

        /// <summary>Defaults without a stored thickness (none saved yet) leave a base plate at its own 0.4.</summary>
        [Fact]
        public void ABasePlateReadsItsOwnThicknessWhenNoneIsStored()
        {
            Model.Start();
            var plate = new BaseFoundationProperties(FoundationType.BasePlate, true);
            plate.ReadDefaults(new CyDialogDefaultsEventArgs { ConfigCategory = new CyConfigCategory("Empty") });
            Assert.Equal(0.4, plate.Thickness, 9);
        }

        /// <summary>A roof cladding saved as default without gutters reads back without gutters.</summary>
        [Fact]
        public void ACladdingSavedWithoutGuttersIsReadBackWithoutGutters()
        {
            Model.Start();
            var written = new RoofCladdingProperties { WithGuttering = false };
            var args = new CyDialogDefaultsEventArgs(written, true);
            Assert.True(written.WriteDefaults(args));

            var read = new RoofCladdingProperties();
            Assert.True(read.ReadDefaults(args));
            Assert.False(read.WithGuttering);
        }

        /// <summary>A crease's roof cladding thickness saved as default is read back by another crease.</summary>
        [Fact]
        public void ACreasesCladdingThicknessSavedAsDefaultIsReadBack()
        {
            Model.Start();
            var args = new CyDialogDefaultsEventArgs { ConfigCategory = new CyConfigCategory("RoofDefaults") };
            RoofCrease written = new RoofSection(new Line3(0, 0, 0, 5, 0, 0)).RoofCreases[0];
            written.RoofCladdingThickness = 0.05;
            Assert.True(written.WriteDefaults(args));

            RoofCrease read = new RoofSection(new Line3(0, 0, 0, 5, 0, 0)).RoofCreases[0];
            read.ReadDefaults(args);
            Assert.Equal(0.05, read.RoofCladdingThickness, 9);
        }

        /// <summary>A roof style copied into a style that has no outline yet gives it the outline; a copy of a style
        /// has a cladding of its own, which it edits without changing the source's.</summary>
        [Fact]
        public void ACopiedRoofStyleHasItsOwnOutlineAndCladding()
        {
            Model.Start();
            var source = new RoofStyleProperties();
            var target = new RoofStyleProperties(typeof(BaseRoof));
            source.CopyValuesTo(target);
            Assert.Equal(source.BasePolygon.PointCount, target.BasePolygon.PointCount);

            new RoofStyleProperties(source).CladdingProps.CladdingThickness = 0.2;
            Assert.Equal(0.08, source.CladdingProps.CladdingThickness, 9);
        }

        /// <summary>A wire's cloned properties keep its line width.</summary>
        [Fact]
        public void AWiresClonedPropertiesKeepItsLine()
        {
            Model.Start();
            var wire = new WireProperties();
            wire.LineProps.Width = 0.5f;
            Assert.Equal(0.5f, ((WireProperties)wire.Clone()).LineProps.Width);
        }
    }
}
