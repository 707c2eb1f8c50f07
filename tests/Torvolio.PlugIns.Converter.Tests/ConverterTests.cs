/*
 * Exercises the 3D object converter plug-in from the outside. The tests load it through the
 * plug-in host, run its replacement-symbol handler on a scene file written to the temp folder, and
 * reach its internal types by reflection for document embedding and the two settings classes. The
 * last test drives its browser inside the program window. Internal types, fields and methods are
 * looked up by name strings, so renaming them in the plug-in assembly breaks these tests only at
 * run time. The input files and folders the tests create are deleted in finally blocks.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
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
            // A fresh folder named by a GUID in "N" form (32 hex digits, no hyphens) holds only a
            // copy of this plug-in's assembly, so CollectPlugIns scans nothing else.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(Converter).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.Converter.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                // Matches by full type name rather than by type, so the entry is still found if
                // the copied file is loaded as a separate assembly; Single fails on none or on
                // duplicates.
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(Converter).FullName);
                Assert.Equal("3D Object Converter", data.PlugIn.Name);
                // InitializePlugIns calls the plug-in's Initialize; since it refuses this host,
                // Initialized stays false and the refusal text is expected among the host's
                // LoadErrors.
                Application.InitializePlugIns();
                Assert.False(data.Initialized);
                Assert.Contains(Application.PlugInHost.LoadErrors, e => e.Contains("does not belong to this application"));
            }
            finally
            {
                // Plug-ins are finalized before the folder is deleted; the recursive delete also
                // removes the copied assembly.
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>The replacement tool gives a 3D object file its 2D symbol chunk and takes it away again.</summary>
        [Fact]
        public void ReplacementSymbolIsCreatedAndRemovedInObjectFile()
        {
            // The scene manager is initialized before any node is created or written.
            SceneManager.StartupInitialize();
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".cyg");
            IGroupNode root = SceneManager.CreateGroupNode();
            root.Name = "Table";
            IGeometryNode plate = SceneManager.CreateGeometryNode();
            // Four corners of a 1.2 by 0.8 plate at height 0.7, joined into one face by AddFace.
            plate.AddVertex(0, 0, 0.7, 0, 0);
            plate.AddVertex(1.2, 0, 0.7, 1, 0);
            plate.AddVertex(1.2, 0.8, 0.7, 1, 1);
            plate.AddVertex(0, 0.8, 0.7, 0, 1);
            plate.AddFace();
            plate.Material = SceneManager.CreateBaseMaterial();
            plate.Parent = root;
            // The handler works on a file path, not on nodes, so the scene must be on disk first.
            Assert.True(SceneManager.WriteSceneNode(root, file));
            try
            {
                // Create and then Remove run on the same file; each is checked by loading the file
                // again and looking for the symbol chunk.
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

        /// <summary>Embedding a document replaces every document chunk the object holds, two adjacent ones too.</summary>
        [Fact]
        public void EmbeddedDocumentReplacesBothOldDocumentChunks()
        {
            SceneManager.StartupInitialize();
            IGroupNode root = SceneManager.CreateGroupNode();
            // Two PDF chunks sit next to each other, so the embedding must replace both, not just
            // the first it finds.
            root.NonVisualChunks.Add(new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PDF, new byte[] { 1 }));
            root.NonVisualChunks.Add(new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PDF, new byte[] { 2 }));
            string pdf = Path.GetTempFileName();
            File.WriteAllBytes(pdf, new byte[] { 3, 4 });
            try
            {
                // EmbedPdfChunk is private and static, reached by name in its own namespace;
                // Invoke passes null as the target because the method is static.
                MethodInfo embed = typeof(Converter).Assembly.GetType("TorvolioObjectScaling.ScaledObjectProperties")
                    .GetMethod("EmbedPdfChunk", BindingFlags.NonPublic | BindingFlags.Static);
                Assert.True((bool)embed.Invoke(null, new object[] { root, pdf, pdf + ".cyg" }));
                // One chunk left, holding the new file's bytes {3, 4}, shows that both old chunks
                // {1} and {2} are gone.
                Assert.Equal(1, root.NonVisualChunks.Count);
                Assert.Equal(new byte[] { 3, 4 }, root.NonVisualChunks[0].ChunkData);
            }
            finally
            {
                File.Delete(pdf);
            }
        }

        /// <summary>The object conversion settings start with the diffuse factor saved as their dialog's defaults.</summary>
        [Fact]
        public void ConversionSettingsStartWithTheSavedDiffuseFactor()
        {
            Type type = typeof(Converter).Assembly.GetType("TorvolioObjectScaling.ConverterSettings");
            // The category name is derived from the settings type, and the option is set to 1.5
            // before any settings object exists, so the constructor can only get it from there.
            CyConfigCategory category = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.DefaultDialogData, null, 0, type), true];
            category.Options["DiffuseFactor", true].Value = 1.5;
            try
            {
                // The non-public instance constructor taking one bool is invoked with true.
                object settings = Activator.CreateInstance(type, BindingFlags.NonPublic | BindingFlags.Instance, null, new object[] { true }, null);
                Assert.Equal(1.5, type.GetProperty("DiffuseFactor").GetValue(settings));
            }
            finally
            {
                // The category is global configuration, so it is removed to keep the 1.5 from
                // reaching other tests.
                GlobalConfig.Categories.Remove(category);
            }
        }

        /// <summary>With the aspect ratio kept the width is left to the image: the real height is the height entered.</summary>
        [Fact]
        public void RealHeightWithAspectRatioIsTheHeightEntered()
        {
            Type type = typeof(Converter).Assembly.GetType("TorvolioObjectScaling.ObjSettings");
            object settings = Activator.CreateInstance(type, true);
            type.GetProperty("UseAspectRatio").SetValue(settings, true);
            // Width 0 with the aspect ratio kept: a height of 2.0 should come back unchanged as
            // RealHeight.
            type.GetProperty("Width").SetValue(settings, 0.0);
            type.GetProperty("Height").SetValue(settings, 2.0);
            Assert.Equal(2.0, type.GetProperty("RealHeight").GetValue(settings));
        }

        /// <summary>The converter's browser, opened from the plug-in object the host created (its host check refuses
        /// this application; its settings are registered as its start-up registers them behind that check): the
        /// user's objects folder lists an object file, which is picked, shown and converted with the "Convert file"
        /// button of the preview's overflow; the existing file is overwritten on Yes and the saved object loads.</summary>
        [Fact]
        public void BrowserListsPicksAndConvertsAnObjectFile()
        {
            // Covers public, private, static and instance members, so every reflective lookup
            // below uses one mask.
            const BindingFlags any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;
            string file = null;
            try
            {
                ProgramWindow.Run(window =>
                {
                    object plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).First(p => p.GetType().FullName == typeof(Converter).FullName);
                    // Sets the static _settings field (hence the null target) to a newly
                    // registered config category, as the plug-in's start-up would.
                    plugIn.GetType().GetField("_settings", any).SetValue(null, Application.PlugInHost.RegisterConfigCategory(plugIn));
                    file = Path.Combine(IOManager.IORegistry[CyFileType.Scene].DefaultPaths.UserPath, "Chair.cyg");
                    // Copies the program's Box.cyg in as Chair.cyg, overwriting a file left from
                    // an earlier run.
                    File.Copy(Path.Combine(ProgramWindow.ProgramFolder, "..", "Objects", "Basics", "Box.cyg"), file, true);

                    // Answering returns the texts of the dialogs it answered; an empty list means
                    // starting the converter raised no message.
                    List<string> opened = ProgramWindow.Answering("OK", () =>
                        plugIn.GetType().GetMethod("OnConverterStart", any).Invoke(plugIn, new object[] { null, Guid.Empty }));
                    Assert.Empty(opened);
                    Control conv = ProgramWindow.AllControls(window.MdiChildren.Single(f => f.GetType().Name == "ConvBrowser"))
                        .Single(c => c.GetType().Name == "ConvControl");
                    TreeView tree = (TreeView)conv.GetType().GetField("treeFiles", any).GetValue(conv);
                    ListView list = (ListView)conv.GetType().GetField("listFiles", any).GetValue(conv);
                    // Selecting the user-path node fills the list; Single expects Chair.cyg to be
                    // the only object file there.
                    tree.SelectedNode = tree.Nodes.Cast<TreeNode>().Single(n => n.Text == "User object path");
                    ListViewItem item = list.Items.Cast<ListViewItem>().Single();
                    Assert.Equal("Chair.cyg", item.Text);
                    item.Selected = true;
                    // The wait gives the selection time to load the preview before converting.
                    ProgramWindow.Wait(1000);

                    ToolStripButton convert = (ToolStripButton)conv.GetType().GetField("tbConvertFile", any).GetValue(conv);
                    // The convert button lives in its strip's overflow, so the overflow drop-down
                    // is opened and the click lands at the button's bounds inside it, after a
                    // mouse move.
                    ToolStrip overflow = ((ToolStrip)convert.Owner).OverflowButton.DropDown;
                    // Each dialog is answered with Yes, compared with the ampersand mnemonic
                    // removed, or with OK.
                    List<string> answered = ProgramWindow.Answering(f => ProgramWindow.AllControls(f).OfType<Button>()
                        .FirstOrDefault(b => b.Text.Replace("&", "") == "Yes" || b.Text == "OK"), () =>
                    {
                        ((ToolStrip)convert.Owner).OverflowButton.ShowDropDown();
                        System.Drawing.Rectangle button = convert.Bounds;
                        ProgramWindow.Mouse(overflow, "MouseMove", button.X + 5, button.Y + 5, MouseButtons.None);
                        ProgramWindow.Click(overflow, button.X + 5, button.Y + 5);
                        ProgramWindow.Wait(1000);
                    });
                    // The order matters: first the overwrite question, then the saved message.
                    Assert.Equal(2, answered.Count);
                    Assert.Contains("Object file exists", answered[0]);
                    Assert.Contains("has been saved as", answered[1]);
                    Assert.NotNull(SceneManager.LoadSceneNode(file));
                });
            }
            finally
            {
                // file stays null if Run fails before it is set.
                if (file != null)
                    File.Delete(file);
            }
        }
    }
}
