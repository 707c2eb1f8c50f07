using System;
using System.IO;
using System.Linq;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.IO;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Converter.Tests
{
    public class ConverterTests
    {
        /// <summary>The host finds and creates the plug-in; its Initialize refuses a host that is not its application.</summary>
        [Fact]
        public void HostCreatesThePlugInWhichRefusesAnotherApplication()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(Converter).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.Converter.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(Converter).FullName);
                Assert.Equal("3D Object Converter", data.PlugIn.Name);
                Application.InitializePlugIns();
                Assert.False(data.Initialized);
                Assert.Contains(Application.PlugInHost.LoadErrors, e => e.Contains("does not belong to this application"));
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>The replacement tool gives a 3D object file its 2D symbol chunk and takes it away again.</summary>
        [Fact]
        public void ReplacementSymbolIsCreatedAndRemovedInObjectFile()
        {
            SceneManager.StartupInitialize();
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".cyg");
            IGroupNode root = SceneManager.CreateGroupNode();
            root.Name = "Table";
            IGeometryNode plate = SceneManager.CreateGeometryNode();
            plate.AddVertex(0, 0, 0.7, 0, 0);
            plate.AddVertex(1.2, 0, 0.7, 1, 0);
            plate.AddVertex(1.2, 0.8, 0.7, 1, 1);
            plate.AddVertex(0, 0.8, 0.7, 0, 1);
            plate.AddFace();
            plate.Material = SceneManager.CreateBaseMaterial();
            plate.Parent = root;
            Assert.True(SceneManager.WriteSceneNode(root, file));
            try
            {
                new ReplacementHandler(ReplacementHandler.WorkingMode.Create) { File = file }.HandleReplacementChunks();
                Assert.True(SceneManager.LoadSceneNode(file).NonVisualChunks.ContainsChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL));

                new ReplacementHandler(ReplacementHandler.WorkingMode.Remove) { File = file }.HandleReplacementChunks();
                Assert.False(SceneManager.LoadSceneNode(file).NonVisualChunks.ContainsChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL));
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
