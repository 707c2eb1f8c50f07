using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.AcpLoader.Tests
{
    /// <summary>
    /// The ACP loader plug-in in the program's window. The host creates it from its plug-in folder and its Initialize
    /// refuses this application (it asks for another application guid) before it registers its loaders; its job is run
    /// behind that check: the project loader is registered as Initialize registers it, and an ArCon project file is
    /// read by it into a new document of the window.
    /// </summary>
    public class AcpLoaderTests
    {
        static PlugInData PlugIn
        {
            get { return CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == "Torvolio.PlugIns.AcpLoader.AcpLoader"); }
        }

        /// <summary>The project loader, registered as the plug-in's Initialize registers it after its host check.</summary>
        static IDocumentLoader ProjectLoader()
        {
            IORegister register = IOManager.IORegistry[CyFileType.Archicad];
            IDocumentLoader loader = register.Loaders.OfType<IDocumentLoader>().FirstOrDefault();
            if (loader == null)
            {
                loader = (IDocumentLoader)Activator.CreateInstance(PlugIn.PlugIn.GetType().Assembly.GetType("Torvolio.PlugIns.AcpLoader.AcpDocumentLoader"));
                register.Loaders.Add(loader);
            }
            return loader;
        }

        static void Put(BinaryWriter w, long at, params object[] values)
        {
            w.BaseStream.Position = at;
            foreach (object v in values)
            {
                if (v is int i) w.Write(i);
                else if (v is uint u) w.Write(u);
                else if (v is float f) w.Write(f);
                else if (v is byte b) w.Write(b);
                else if (v is string s) w.Write(Encoding.Default.GetBytes(s));
            }
        }

        /// <summary>
        /// An ArCon project as its reader reads it: the 100-byte header ("ArCon - Projekt", the chunk count), the chunk
        /// table (id, offset, length, checksum), the building list chunk (0x1C0000: one building) and the story
        /// container of the building (0x40000) with one story chunk: its record (id, level, top, ceiling and floor
        /// heights, name at 424) and its walls (start, end, kind, thickness, no wall segments).
        /// </summary>
        static string WriteProject(string building, string story, params float[][] walls)
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".acp");
            using (var w = new BinaryWriter(File.Create(file), Encoding.Default))
            {
                const int buildings = 200, container = 300, storyData = 400;
                const int wallRecord = 159, storyHeader = 456, wallHeader = 12;
                int storyLength = storyHeader + wallHeader + walls.Length * wallRecord;
                int buildingsLength = 20 + 28 + 16;
                // header
                Put(w, 0, "ArCon - Projekt", (byte)0, (byte)0, (byte)0, (byte)0, (byte)4, 0, 0, 2u, 0);
                // chunk table: the building list and the building's story container
                Put(w, 100, 0x1C0000u, (uint)buildings, (uint)buildingsLength, 0u);
                Put(w, 116, 0x40000u, (uint)container, 0u, 0u);
                // building list: count at 8, one offset, one entry (pointer 28, name length, no child data)
                Put(w, buildings + 8, 1, 0, 0);
                Put(w, buildings + 20, 28, 0, 16, 0, 0, 0, 0, building);
                // story container: one story chunk
                Put(w, container, 1, 0x40001u, (uint)storyData, (uint)storyLength, 0u);
                // story record: header size, id 1, level 0, top 2.5, ceiling 0.2, floor 0, name
                Put(w, storyData, storyHeader, 0, (byte)0, (byte)1, 0f, 2.5f, 0f, 0.2f, 0f, 0f, 0f);
                Put(w, storyData + 424, story);
                Put(w, storyData + storyHeader, wallHeader, 0, walls.Length);
                for (int i = 0; i < walls.Length; i++)
                {
                    long at = storyData + storyHeader + wallHeader + i * wallRecord;
                    float[] wall = walls[i];
                    // size, start, end, kind 2 (outer wall), thickness; the wall segment counts (at 87) stay 0
                    Put(w, at, wallRecord, 0, wall[0], wall[1], wall[2], wall[3], 0, 2, wall[4]);
                }
                w.BaseStream.SetLength(storyData + storyLength);
            }
            return file;
        }

        /// <summary>Reads the file with the project loader, a user confirming its import dialog; the texts of the
        /// forms answered are given back.</summary>
        static Document Load(string file, out System.Collections.Generic.List<string> answered)
        {
            var events = new EventHandlerList();
            Document doc = null;
            answered = ProgramWindow.Answering("OK", () => doc = ProjectLoader().Load(file, events));
            return doc;
        }

        /// <summary>The object loader, registered as the plug-in's Initialize registers it after its host check.</summary>
        static ISceneNodeLoader ObjectLoader()
        {
            IORegister register = IOManager.IORegistry[CyFileType.ArchicadScene];
            ISceneNodeLoader loader = register.Loaders.OfType<ISceneNodeLoader>().FirstOrDefault();
            if (loader == null)
            {
                loader = (ISceneNodeLoader)Activator.CreateInstance(PlugIn.PlugIn.GetType().Assembly.GetType("Torvolio.PlugIns.AcpLoader.AcoSceneNodeLoader"));
                register.Loaders.Add(loader);
            }
            return loader;
        }

        /// <summary>
        /// An ArCon object as its loader reads it: the 256-byte header (object name at 121, geometry offset at 220),
        /// the eight counts (lamps, materials, textures, subobjects, point normals, area normals, points, areas) and
        /// 32 reserved bytes, then the lamps; with a triangle, one subobject, one area normal, three points (no own
        /// normal) and one area of material index 0. No materials.
        /// </summary>
        static string WriteObject(string name, int lamps, bool triangle)
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".aco");
            using (var w = new BinaryWriter(File.Create(file), Encoding.Default))
            {
                Put(w, 121, name);
                Put(w, 220, 256u);
                int n = triangle ? 1 : 0;
                Put(w, 256, lamps, 0, 0, n, 0, n, 3 * n, n);
                w.BaseStream.Position = 320;
                for (int i = 0; i < lamps; i++)
                    Put(w, w.BaseStream.Position, 1f, 1f, 1f, 0f, 0f, 2f, 0, 0);
                if (triangle)
                {
                    // subobject: bounding box, 3 points, 1 area, start offsets
                    Put(w, w.BaseStream.Position, 0f, 0f, 0f, 1f, 1f, 0f, 3u, 1, 0u, 0u);
                    Put(w, w.BaseStream.Position, 0f, 0f, 1f);
                    float[][] points = { new[] { 0f, 0f }, new[] { 1f, 0f }, new[] { 0f, 1f } };
                    foreach (float[] pt in points)
                    {
                        Put(w, w.BaseStream.Position, pt[0], pt[1], 0f, 0f, 0f);
                        w.Write((ushort)0xFFFF);
                        w.Write((ushort)0);
                    }
                    // area: d, point indices 0 1 2 0, normal indices, flags, area normal 0, material 0, texture 0
                    w.Write(0f);
                    foreach (ushort v in new ushort[] { 0, 1, 2, 0, 0, 0, 0, 0, 0, 0, 0, 0 })
                        w.Write(v);
                }
            }
            return file;
        }

        /// <summary>An object without materials whose one subobject has a triangle is read into its geometry
        /// node.</summary>
        [Fact]
        public void AnObjectWithoutMaterialsIsReadIntoItsGeometryNode()
        {
            string file = WriteObject("Tisch", 0, true);
            try
            {
                ProgramWindow.Run(window =>
                {
                    ISceneNode node = ObjectLoader().Load(file);
                    Assert.IsAssignableFrom<IGeometryNode>(node);
                    Assert.Equal("Tisch", node.Name);
                });
            }
            finally
            {
                File.Delete(file);
            }
        }

        /// <summary>An object that holds one lamp and nothing else is read into that lamp.</summary>
        [Fact]
        public void AnObjectWithOneLampOnlyIsReadIntoTheLamp()
        {
            string file = WriteObject("Leuchte", 1, false);
            try
            {
                ProgramWindow.Run(window =>
                {
                    ISceneNode node = ObjectLoader().Load(file);
                    Assert.IsAssignableFrom<ILightNode>(node);
                    Assert.Null(node.Parent);
                });
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void TheHostCreatesThePlugInWhoseHostCheckRefusesThisApplication()
        {
            ProgramWindow.Run(window =>
            {
                Assert.False(PlugIn.Initialized);
                Assert.Contains(CyApp.PlugInHost.LoadErrors, e => e.Contains("(Torvolio.PlugIns.AcpLoader.AcpLoader)")
                    && e.EndsWith(new InvalidHostAppException().Message));
            });
        }

        /// <summary>A project with the building "Haus" whose story "EG" has two outer walls is read into a new
        /// document: its building, its story (2.5 m high) and the two walls with their thickness.</summary>
        [Fact]
        public void AProjectFileIsReadIntoADocumentWithItsBuildingStoryAndWalls()
        {
            string file = WriteProject("Haus", "EG", new[] { 0f, 0f, 5f, 0f, 0.3f }, new[] { 5f, 0f, 5f, 4f, 0.3f });
            try
            {
                ProgramWindow.Run(window =>
                {
                    Document doc = Load(file, out var answered);
                    Assert.True(doc != null, string.Join(Environment.NewLine, ProjectLoader().BugStack.Exceptions.Cast<Exception>()));
                    Assert.StartsWith("ArCon project import", Assert.Single(answered));
                    BEnvironment environment = AECManager.GetEnvironment(doc);
                    BBuilding building = environment.Buildings.Cast<BBuilding>().Single();
                    Assert.Equal("Haus", building.Props.ObjectName);
                    BStory story = building.Stories.Cast<BStory>().Single();
                    Assert.Equal("EG", story.Props.ObjectName);
                    Assert.Equal(2.5, story.Height, 6);
                    BaseWall[] walls = story.CurrentFoil.BaseObjectList.OfType<BaseWall>().ToArray();
                    Assert.Equal(2, walls.Length);
                    Assert.All(walls, wall => Assert.Equal(0.3, wall.Props.Thickness, 6));
                    Assert.Contains(walls, wall => Math.Abs(wall.Length - 5) < 1e-6);
                    Assert.Contains(walls, wall => Math.Abs(wall.Length - 4) < 1e-6);
                });
            }
            finally
            {
                File.Delete(file);
            }
        }

        /// <summary>A file that is no ArCon project (its header names another program) gives no document; the loader
        /// reports that reading the project file failed.</summary>
        [Fact]
        public void AFileThatIsNoProjectGivesNoDocument()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".acp");
            File.WriteAllBytes(file, Encoding.ASCII.GetBytes(new string('x', 400)));
            try
            {
                ProgramWindow.Run(window =>
                {
                    int documents = CyApp.DocList.Count;
                    Assert.Null(Load(file, out var answered));
                    Assert.Empty(answered);
                    Assert.Equal(documents, CyApp.DocList.Count);
                    Assert.Contains(ProjectLoader().BugStack.Exceptions.Cast<Exception>(), e => e.Message.Contains("Reading the project file failed"));
                });
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
