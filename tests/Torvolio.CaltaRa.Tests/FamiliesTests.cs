using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Stair.StairMath;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CaltaRa.Tests
{
    public class FamiliesTests
    {
        /// <summary>A 5 m outer wall as the wall tool inserts it: its length, its four faces and its volume;
        /// a 1 x 1 wall hole inserted as the hole tool does leaves the length and cuts its own size out of
        /// the outer face and its size times the thickness out of the volume; each layer has its layout's material.</summary>
        [Fact]
        public void WallQuantitiesWithAnOpeningCutOut()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                Document doc = story.Document;
                BasePropertiesCollList props = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)WallType.Outer);
                BaseWall wall = new BaseWall(doc, story, new Vector3(0, 0, 0), new Vector3(5, 0, 0), 0, 0, props);
                doc.Insert(wall, story.CurrentFoil, "Wall");
                double h = wall.Height, t = wall.Thickness;
                Assert.Equal(5, wall.Length, 6);
                Assert.Equal(2 * (5 + t) * h, wall.GetArea(WallAreaType.SurfaceArea), 6);
                Assert.Equal(5 * t * h, wall.GetVolume(), 6);
                Assert.All(wall.LayoutProps.Layers.Cast<BaseLayer>(), l => Assert.False(string.IsNullOrEmpty(l.Material.Name)));

                // the hole polygon tool: a 1 x 1 outline centred on the origin, its centre at 2.5 m along the wall
                // and 1.5 m up (HoleToolUtil.CreateAndInsertHole)
                BasePropertiesCollList holeProps = Application.BaseProps.FindBasePropertiesList(typeof(BaseHole), (int)HoleType.Wall);
                ((BaseHoleProperties)holeProps.GetTypedObject(typeof(BaseHoleProperties))).ParapetHeight = 1.0;
                Poly2 square = new Poly2();
                square.Points.Add(new Vector2(-0.5, -0.5));
                square.Points.Add(new Vector2(0.5, -0.5));
                square.Points.Add(new Vector2(0.5, 0.5));
                square.Points.Add(new Vector2(-0.5, 0.5));
                BaseOpeningElementContour contour = new BaseOpeningElementContour();
                contour.Origin.CopyValuesFrom(square.Points[0]);
                contour.AddPoly(square);
                Vector3 normal = wall.GetInnerWallSide().GetNormal();
                Transform3D place = new Transform3D();
                place.RotateZ(BaseOpening.GetNormalRotationZ(normal));
                place.Move(new Vector3(2.5, 0, 1.5));
                BaseHole hole = new BaseHole(doc, wall, contour, place, normal, holeProps, HoleType.Wall, false);
                wall.AddChildElement(hole, false);
                doc.Insert(hole, story.CurrentFoil, "Hole");
                double cut = 1.0;
                Assert.Equal(5, wall.Length, 6);
                Assert.Equal(5 * h - cut, wall.GetWallSideArea(0, true), 6);
                Assert.Equal((5 * h - cut) * t, wall.GetVolume(), 6);
            });
        }

        /// <summary>A chimney in the ground story of a two-story building, its top story's inside material set to another
        /// one: its dialog's "all stories" with the top story chosen gives both stories the top story's inside material
        /// and keeps the outside material (story i's material is slot i + 1, slot 0 the outside one; the top story kept its
        /// old material and the outside one was overwritten).</summary>
        [Fact]
        public void AChimneysStoryMaterialChosenForAllStoriesGoesToEveryStory()
        {
            ProgramWindow.Run(window =>
            {
                BStory ground = Model.NewDocument(window);
                Document doc = ground.Document;
                BBuilding building = ground.Building;
                building.AddStory(ground, new BStory(doc, building, ground.Props, 2.8, true), true);
                BasePropertiesCollList props = Application.BaseProps.FindBasePropertiesList(typeof(BaseChimney), 0);
                if (props.GetTypedObject(typeof(Elements.Chimney.BaseChimneyProperties)) == null)
                    props.Add(new Elements.Chimney.BaseChimneyProperties(true));
                BaseChimney chimney = new BaseChimney(doc, new Vector3(1, 1, 0), props, ground);
                doc.Insert(chimney, ground.CurrentFoil, "Chimney");
                Collections.AECMaterialList materials = chimney.Props.Materials;
                Assert.Equal(3, materials.Count);
                string outside = materials[0].Name, top = "Top story material";
                materials[2] = AECManager.MaterialDatabase.CreateMaterial(top, true, true);
                materials[2].Name = top;

                doc.SelectObject(chimney, true);
                Assert.Single(ProgramWindow.Answering(form =>
                {
                    System.Collections.Generic.List<System.Windows.Forms.Control> all = ProgramWindow.AllControls(form).ToList();
                    ((System.Windows.Forms.ComboBox)all.Single(c => c.Name == "cboStories")).SelectedIndex = 1;
                    ((System.Windows.Forms.CheckBox)all.Single(c => c.Name == "chkAllStories")).Checked = true;
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties")));
                materials = Assert.Single(doc.FindBaseObjectsByType<BaseChimney>(false, null)).Props.Materials;
                Assert.Equal(new[] { outside, top, top }, materials.Cast<Materials.AECMaterial>().Select(m => m.Name));
            });
        }

        /// <summary>The stair tool's step rule: a straight 3.5 m flight over 2.8 m takes the step count whose
        /// 2 * rise + going lies nearest 0.63 (15 steps of 0.1867 on goings of 0.25); a height under
        /// one 0.1 riser gives no stair.</summary>
        [Fact]
        public void StairStepsFollowTheRiseToRunRule()
        {
            BaseStairProperties props = new BaseStairProperties(typeof(BaseStair), 0);
            props.InputPolygon = new Poly3();
            props.InputPolygon.Points.Add(new Vector3(0, 0, 0));
            props.InputPolygon.Points.Add(new Vector3(3.5, 0, 0));
            StaircaseBase flight = new StaircaseBase(props);
            Assert.True(flight.CreateCurves(true, false));
            Assert.Equal(3.5, flight.CurveWalkingLine.Lenght, 6);

            Assert.True(StaircaseBase.ComputeOptimumRiseToRunRatio(props.StairHeight, flight.CurveWalkingLine.Lenght,
                out int steps, out double rise, out double going));
            Assert.Equal(15, steps);
            Assert.Equal(2.8 / 15, rise, 6);
            Assert.Equal(0.25, going, 6);
            Assert.False(StaircaseBase.ComputeOptimumRiseToRunRatio(0.05, 3.5, out steps, out rise, out going));
        }

        /// <summary>The terrain's height lookup casts a ray down onto its triangulated grid: inside the mesh
        /// it gives the surface height, outside it gives 0.</summary>
        [Theory]
        [InlineData(1.0, 1.0, 0.5)]
        [InlineData(2.5, 1.5, 1.05)]
        [InlineData(9.0, 1.0, 0.0)]
        public void TerrainHeightAtAPoint(double x, double y, double height)
        {
            Vertex3List points = new Vertex3List();
            for (int i = 0; i <= 4; i++)
                for (int j = 0; j <= 4; j++)
                    points.Add(new Vertex3(i, j, 0.3 * i + 0.2 * j, i, j, 0, 0, 1));
            VertexTriangle3List triangles = TerrainMath.DelauneyTriangulate(points);
            MethodInfo lookup = typeof(BaseTerrain).GetMethod("GetPlaneIntersection", BindingFlags.NonPublic | BindingFlags.Static);
            Assert.Equal(height, (double)lookup.Invoke(null, new object[] { triangles, x, y }), 6);
        }

        /// <summary>A hip roof over a 10 x 8 rectangle (45 degree pitch, 0.5 overhang on each side): four
        /// surfaces, two trapezoids and two triangles, together as large as the eaves outline over cos 45.</summary>
        [Fact]
        public void HipRoofSurfacesOverARectangle()
        {
            Poly3 rect = new Poly3();
            rect.Points.Add(new Vector3(0, 0, 0));
            rect.Points.Add(new Vector3(10, 0, 0));
            rect.Points.Add(new Vector3(10, 8, 0));
            rect.Points.Add(new Vector3(0, 8, 0));
            BaseRoof roof = new BaseRoof(null, null, rect, new RoofStyleProperties());
            Assert.True(roof.RebuildSurfaces(true));
            Poly3List surfaces = roof.GetRoofPolygons(RoofLayerType.RoofConstruction, false);
            Assert.Equal(new[] { 3, 3, 4, 4 }, surfaces.Cast<Poly3>().Select(s => s.PointCount).OrderBy(n => n));
            Assert.Equal(11 * 9 / Math.Cos(Math.PI / 4), surfaces.Cast<Poly3>().Sum(s => s.Area), 6);
        }

        /// <summary>A window's fold round a 1 x 1.2 opening in an upright wall plane, as the window sets it up
        /// (BaseOpening puts the opening outline into the fold settings, BaseWindow builds the fold).</summary>
        static FoldSettings WindowFold()
        {
            var fold = new FoldSettings { Create = true, Overlap = 0.01 };
            fold.OpeningPoly.Points.AddRange(new[] { new Vector3(0, 0, 0), new Vector3(1, 0, 0), new Vector3(1, 0, 1.2), new Vector3(0, 0, 1.2) });
            fold.OpeningPoly.Closed = true;
            fold.Material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatShutter"), false, true);
            return fold;
        }

        static string FoldOutline(FoldSettings fold) =>
            string.Join(" ", fold.FoldRep2D.SelectMany(p => p.Contours.Cast<Poly2>()).SelectMany(c => c.Points.Cast<Vector2>()).Select(v => $"{v.x:f6},{v.y:f6}"));

        /// <summary>A fold built again (the window rebuilt) lies where it was built the first time.</summary>
        [Fact]
        public void AFoldBuiltAgainLiesWhereItWasBuiltFirst()
        {
            ProgramWindow.Run(window =>
            {
                Model.NewDocument(window);
                FoldSettings fold = WindowFold();
                fold.BuildFold(0.15, 0);
                string first = FoldOutline(fold);
                fold.BuildFold(0.15, 0);
                Assert.Equal(first, FoldOutline(fold));
            });
        }

        /// <summary>A fold's settings saved with the window and read back build the fold the saved ones built.</summary>
        [Fact]
        public void AFoldReadBackFromAFileIsBuiltAsBefore()
        {
            ProgramWindow.Run(window =>
            {
                Model.NewDocument(window);
                FoldSettings fold = WindowFold();
                var context = new StreamingContext(StreamingContextStates.File);
                var info = new SerializationInfo(typeof(FoldSettings), new FormatterConverter());
                fold.GetObjectData(info, context);
                var read = new FoldSettings(info, context) { Material = fold.Material };
                fold.BuildFold(0.15, 0);
                read.BuildFold(0.15, 0);
                Assert.Equal(FoldOutline(fold), FoldOutline(read));
            });
        }

        /// <summary>The half-and-half plan view of a straight 3.5 m flight: its second part, the steps drawn as hidden,
        /// runs from the cut to the flight's end instead of repeating the first part from the flight's start.</summary>
        [Fact]
        public void AHalfAndHalfStairsSecondPartRunsFromTheCutToTheEnd()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                BaseStairProperties props = new BaseStairProperties(typeof(BaseStair), 0);
                props.InputPolygon = new Poly3();
                props.InputPolygon.Points.Add(new Vector3(0, 0, 0));
                props.InputPolygon.Points.Add(new Vector3(3.5, 0, 0));
                BaseStair stair = new BaseStair(story.Document, story, props);
                var draw = new StairReplacementDraw(new ViewMan2D(story.Document, null), stair, stair.StairModel);
                var parts = (Poly3List)typeof(StairReplacementDraw).GetMethod("GetStairReplacementPolyByType", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(draw, new object[] { eReplacementViewType.viewHalfHalf });
                Assert.Equal(2, parts.Count);
                double cut = parts[0].Points.Cast<Vector3>().Max(p => p.x);
                Assert.Equal(3.5, parts[1].Points.Cast<Vector3>().Max(p => p.x), 6);
                Assert.True(parts[1].Points.Cast<Vector3>().Min(p => p.x) > cut - 0.5);
            });
        }

        /// <summary>A straight 3.5 m flight's solid, drawn either way, is the whole flight between its borders, the same
        /// volume both ways (its sides were missing: 0.65 drawn forward, 0.36 backward).</summary>
        [Fact]
        public void AStraightFlightsSolidIsTheSameDrawnEitherWay()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                double[] volumes = new[] { 0.0, 3.5 }.Select(start =>
                {
                    BaseStairProperties props = new BaseStairProperties(typeof(BaseStair), 0);
                    props.InputPolygon = new Poly3();
                    props.InputPolygon.Points.Add(new Vector3(start, 0, 0));
                    props.InputPolygon.Points.Add(new Vector3(3.5 - start, 0, 0));
                    CySolid.Solid flight = new BaseStair(story.Document, story, props).StairModel.CreateSolids()[0];
                    Assert.Equal(-props.StairWidth / 2, flight.GetBounds().BoxMin.y, 6);
                    return flight.Volume();
                }).ToArray();
                Assert.Equal(volumes[0], volumes[1], 6);
                Assert.True(volumes[0] > 1.3);
            });
        }

        /// <summary>A solid stair of three flights round two landings: the space it takes up, as a room cuts it, has
        /// nothing of the second flight below the first landing where that flight starts, as it has nothing of the last
        /// flight below the second landing.</summary>
        [Fact]
        public void AStairsSpaceHasNoFlightBelowEitherLanding()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                BaseStairProperties props = new BaseStairProperties(typeof(BaseStair), 0) { StairType = eStairType.SolidLanding };
                props.InputPolygon = new Poly3();
                foreach (var (x, y) in new[] { (0, 0), (3, 0), (3, 3), (6, 3) })
                    props.InputPolygon.Points.Add(new Vector3(x, y, 0));
                StaircaseBase model = new BaseStair(story.Document, story, props).StairModel;
                CySolid.Solid space = model.ReplacementSolid(props.FlightpanelThickness, 11, true, out _);
                LandingElement[] landings = model.ArcElements.Cast<CurveBaseEle>().Select(e => (LandingElement)e.Tag).ToArray();
                BBox2 first = landings[0].GetPoly2(model).GetBBox(), second = landings[1].GetPoly2(model).GetBBox();
                double w = props.StairWidth;
                // 0.3 of the flight after the landing, 0.5 deep under the landing's panel: the second flight runs along y,
                // the third along x
                double Below(LandingElement landing, double x, double y, double dx, double dy)
                {
                    var probe = new CySolid.Solid();
                    probe.Box(new Vector3(dx, dy, 0.5));
                    probe.Translate(x, y, landing.mLevelZ - props.FlightpanelThickness - props.StepThickness - 0.5);
                    probe.Intersection(space);
                    return probe.Volume();
                }
                Assert.Equal(0, Below(landings[0], first.max.x - w, first.max.y, w, 0.3), 6);
                Assert.Equal(0, Below(landings[1], second.max.x, second.max.y - w, 0.3, w), 6);
            });
        }

        /// <summary>A wall whose beginning lies in the end of another wall, turned by 45 degrees: joined end to end, the
        /// outline of each face goes on in the same face of the other wall.</summary>
        [Fact]
        public void WallsJoinedBeginningToEndLinkEachFaceToTheSameFace()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = Model.NewDocument(window);
                BasePropertiesCollList props = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)WallType.Outer);
                BaseWall other = new BaseWall(story.Document, story, new Vector3(0, 0, 0), new Vector3(5, 0, 0), 0, 0, props);
                double t = other.Thickness;
                BaseWall wall = new BaseWall(story.Document, story, new Vector3(5 - t / 2, 0, 0), new Vector3(8 - t / 2, 3, 0), 0, 0, props);
                MethodInfo join = typeof(WallIntersector).GetMethod("JoinWallEnds", BindingFlags.NonPublic | BindingFlags.Static);
                Assert.True((bool)join.Invoke(null, new object[] { wall, IntersectionLocation.Beginning, other, IntersectionLocation.End }));
                Assert.Same(wall.WallSides[0].Segments[0], other.WallSides[0].Segments.Cast<WallSegment>().Last().Next);
                Assert.Same(other.WallSides[2].Segments[0], wall.WallSides[2].Segments.Cast<WallSegment>().Last().Next);
            });
        }
    }
}
