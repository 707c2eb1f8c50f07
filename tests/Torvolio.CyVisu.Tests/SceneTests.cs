using System;
using System.IO;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.IO;
using Xunit;

namespace Torvolio.CyVisu.Tests
{
    public class SceneTests
    {
        public SceneTests()
        {
            // what the program's Main does before any view is made
            SceneManager.StartupInitialize();
        }

        [Fact]
        public void StartupMakesTheBuiltInMaterialsAndFactories()
        {
            Assert.Equal("Default material", SceneManager.DefaultMaterial.Name);
            Assert.Equal(1.0, SceneManager.SelectionMaterial.BaseColor.r);
            Assert.Equal(0.0, SceneManager.SelectionMaterial.BaseColor.g);
            Assert.Same(SceneManager.FindMaterialFactory("BASEMATERIAL"), SceneManager.FindMaterialFactory("BaseMaterial"));
            Assert.NotNull(SceneManager.CreateSceneNode("BoxNode"));
        }

        [Fact]
        public void SceneBoundsFollowAddedAndRemovedObjects()
        {
            ISceneGraph scene = SceneManager.CreateSceneGraph();
            ISceneNode box = SceneManager.CreateSceneNode("BoxNode");
            scene.AddObject(box);
            Assert.Equal(1, scene.Objects.Count);
            Assert.Equal(-0.5, scene.WorldBounds.BoxMin.x, 6);
            Assert.Equal(0.5, scene.WorldBounds.BoxMax.z, 6);

            scene.RemoveObject(box);
            Assert.Equal(0, scene.Objects.Count);
            Assert.True(scene.WorldBounds.Empty);
            SceneManager.DisposeSceneGraph(scene);
        }

        [Fact]
        public void CameraKeepsItsViewWhenMovedAndRefusesAPositionOnItsTarget()
        {
            ICameraNode camera = SceneManager.CreateCameraNode();
            camera.Target = new Vector3(0, 0, 0);
            camera.Position = new Vector3(0, -10, 0);
            Assert.Equal(1.0, camera.Direction.y, 6);

            camera.Position = new Vector3(0, 0, 0.0001);
            Assert.Equal(-10.0, camera.Position.y, 6);

            camera.MoveTo(5, -10, 0);
            Assert.Equal(5.0, camera.Target.x, 6);
            Assert.Equal(1.0, camera.Direction.y, 6);
        }

        [Fact]
        public void CameraRefusesACoordinateThatPutsItOnItsTarget()
        {
            ICameraNode camera = SceneManager.CreateCameraNode();
            camera.Target = new Vector3(0, 0, 0);
            camera.Position = new Vector3(0, -10, 0);

            camera.PositionY = 0;
            Assert.Equal(-10.0, camera.PositionY, 6);
            Assert.Equal(1.0, camera.Direction.y, 6);
        }

        [Fact]
        public void ImageRendererReturnsTheRenderedPicture()
        {
            ISceneGraph scene = SceneManager.CreateSceneGraph();
            scene.AddObject(SceneManager.CreateSceneNode("BoxNode"));
            ICameraNode camera = SceneManager.CreateCameraNode();
            camera.Target = new Vector3(0, 0, 0);
            camera.Position = new Vector3(0, -5, 0);
            IRenderer renderer = SceneManager.CreateRenderer("RendererImage");
            renderer.GotWindow(System.IntPtr.Zero);
            renderer.Resize(16, 16);

            System.Drawing.Bitmap image = renderer.RenderToImage(scene, camera, 40, 30);
            Assert.NotNull(image);
            Assert.Equal(40, image.Width);
            Assert.Equal(30, image.Height);

            renderer.LostWindow();
            SceneManager.DisposeRenderer(renderer);
        }

        [Fact]
        public void ClearingASceneKeepsItsInternalObjectsDrawn()
        {
            ISceneGraph scene = SceneManager.CreateSceneGraph();
            ISceneNode grid = SceneManager.CreateSceneNode("BoxNode");
            grid.IsInternal = true;
            scene.AddObject(grid);
            scene.AddObject(SceneManager.CreateSceneNode("BoxNode"));
            Assert.Equal(2, scene.DrawableObjects.Count);

            scene.ClearScene();
            Assert.Equal(1, scene.Objects.Count);
            Assert.Equal(1, scene.DrawableObjects.Count);
            Assert.Same(grid.DisplayList, scene.DrawableObjects[0]);
        }

        [Fact]
        public void TesselatedPolygonWithHoleCoversOnlyTheRing()
        {
            Poly3Ex ring = new Poly3Ex(Square(0, 0, 10));
            ring.AddContour(Square(4, 4, 2));
            double area = 0;
            foreach (Triangle3 triangle in Tesselator.Tesselate(ring))
                area += triangle.Area;
            Assert.Equal(96.0, area, 6);
        }

        /// <summary>A preview of a box scaled to a millionth shows the preview's grey background: in the world each of the
        /// box's faces is too small to be hit and is left out of the ray tracer's tree, which had room for as many nodes as
        /// triangles, none, so writing its first node threw and the preview was left blank.</summary>
        [Fact]
        public void APreviewIsMadeOfABoxScaledToAMillionth()
        {
            ISceneNode box = SceneManager.CreateSceneNode("BoxNode");
            box.TransformControl.ScaleBy(1e-6, 1e-6, 1e-6);
            using (System.Drawing.Bitmap preview = SceneManager.CreatePreviewForObject(box, 16, 16))
                Assert.Equal(System.Drawing.Color.FromArgb(0, 127, 127, 127), preview.GetPixel(8, 8));
        }

        /// <summary>A box moved 10 along x is hit by a ray through its new place before anything draws it again: the hit
        /// test took the box's place in the world from before the move, so the ray missed the box.</summary>
        [Fact]
        public void AMovedBoxIsHitWhereItWasMovedTo()
        {
            ISceneNode box = SceneManager.CreateSceneNode("BoxNode");
            Assert.True(box.IntersectsRay(new Ray(new Vector3(0, -5, 0), new Vector3(0, 1, 0))));
            box.TransformControl.MoveBy(10, 0, 0);
            Assert.True(box.IntersectsRay(new Ray(new Vector3(10, -5, 0), new Vector3(0, 1, 0))));
        }

        /// <summary>A unique list refuses a range that holds the same element twice, as it refuses one already in the list,
        /// and stays unchanged; it takes a list with spare room while it holds a null.</summary>
        [Fact]
        public void AUniqueListRefusesARangeThatHoldsAnElementTwice()
        {
            IMaterial material = SceneManager.CreateBaseMaterial();
            MaterialList materials = new MaterialList();
            materials.IsUnique = true;
            Assert.Throws<NotSupportedException>(() => materials.AddRange(new IMaterial[] { material, material }));
            Assert.Equal(0, materials.Count);

            materials.Add(null);
            MaterialList more = new MaterialList();
            more.Add(material);
            materials.AddRange(more);
            Assert.Equal(2, materials.Count);

            ISceneGraph scene = SceneManager.CreateSceneGraph();
            SceneGraphList twice = new SceneGraphList();
            twice.Add(scene);
            twice.Add(scene);
            SceneGraphList scenes = new SceneGraphList();
            scenes.IsUnique = true;
            Assert.Throws<NotSupportedException>(() => scenes.AddRange(twice));
            Assert.Equal(0, scenes.Count);
        }

        /// <summary>A material saved with a negative normal map gain reads back with that gain.</summary>
        [Fact]
        public void AMaterialKeepsANegativeNormalMapGain()
        {
            IMaterial saved = SceneManager.CreateBaseMaterial();
            saved.NormalMapGain = -0.5;
            Guid matID, texID, nrmID, nameID;
            bool loaded;
            IMaterial read = CygFile.DecodeMaterialChunk(CygFile.CreateMaterialChunk(saved), out matID, out texID, out nrmID, out nameID, false, out loaded);
            Assert.Equal(-0.5, read.NormalMapGain, 6);
        }

        /// <summary>An object file that lists a child before its parent loads as the parent, with the child below it.</summary>
        [Fact]
        public void AnObjectFileListingAChildFirstLoadsAsItsRoot()
        {
            ISceneNode root = SceneManager.CreateSceneNode("BoxNode");
            SceneManager.CreateSceneNode("BoxNode").Parent = root;
            MemoryStream written = new MemoryStream();
            Assert.True(SceneManager.WriteSceneNode(root, written, ".cyg"));

            TorvolioFile file = new TorvolioFile();
            written.Position = 0;
            Assert.True(file.Read(written));
            // the writer puts the parent's geometry right before its child's
            int first = 0;
            while (file.Chunks[first].ChunkID != TorvolioChunkIDs.CYG_CHUNK_ID_GEODATA)
                first++;
            FileChunk parent = file.Chunks[first];
            file.Chunks[first] = file.Chunks[first + 1];
            file.Chunks[first + 1] = parent;
            MemoryStream reordered = new MemoryStream();
            Assert.True(file.Write(reordered));
            reordered.Position = 0;

            ISceneNode loaded = SceneManager.LoadSceneNode(reordered, ".cyg");
            Assert.Null(loaded.Parent);
            Assert.Equal(1, loaded.ChildCount);
        }

        private static Poly3 Square(double x, double y, double size)
        {
            Vector3List points = new Vector3List();
            points.Add(new Vector3(x, y, 0));
            points.Add(new Vector3(x + size, y, 0));
            points.Add(new Vector3(x + size, y + size, 0));
            points.Add(new Vector3(x, y + size, 0));
            return new Poly3(points);
        }
    }
}
