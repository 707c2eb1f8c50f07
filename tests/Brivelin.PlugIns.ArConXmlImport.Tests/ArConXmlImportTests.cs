/*
 * Two xUnit tests of the ArCon XML import plug-in. The first copies the plug-in assembly into a
 * new temporary folder, lets the application's plug-in host collect and initialize it, and checks
 * that a loader named ArConXmlLoader is registered for .xml files. The second runs on its own STA
 * thread: it brings up the application, opens the main window with a new document, runs the loader
 * by reflection on a small house file, and checks the building, storey and walls it creates. An
 * exception on that thread is caught and rethrown on the test thread.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.PlugIn;
using Torvolio.PrilaZo.IO;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.ArConXmlImport.Tests
{
    public class ArConXmlImportTests
    {
        /// <summary>The host finds and creates the plug-in; its Initialize registers the XML loader with the IO registry.</summary>
        [Fact]
        public void HostCreatesThePlugInWhichRegistersTheXmlLoader()
        {
            // The folder has a fresh Guid name and receives only the plug-in dll, so
            // CollectPlugIns scans nothing else.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(ArConXmlImport).Assembly.Location, Path.Combine(dir, "Brivelin.PlugIns.ArConXmlImport.dll"));
            try
            {
                // The IO registry is set up before the plug-ins are initialized, because the
                // plug-in's Initialize registers its loader there.
                Torvolio.PrilaZo.GlobalConfig.Initialize();
                IOManager.Initialize();
                CyApp.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Single(d => d.PlugIn.GetType().FullName == typeof(ArConXmlImport).FullName);
                Assert.Equal("ArCon XML Import", data.PlugIn.Name);
                CyApp.InitializePlugIns();
                // The host's load errors become the failure message, so a refused Initialize shows
                // its reason.
                Assert.True(data.Initialized, string.Join("\n", CyApp.PlugInHost.LoadErrors));
                // Single fails the test when no loader, or more than one, has this name across all
                // registries.
                ILoader loader = IOManager.IORegistry.SelectMany(r => r.Loaders.Cast<ILoader>()).Single(l => l.Name == "ArConXmlLoader");
                Assert.Contains(".xml", loader.SupportedFileTypes[0].Extensions);
            }
            finally
            {
                // Runs in finally, so the plug-ins are finalized and the folder is deleted
                // recursively even when an assert fails.
                CyApp.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>
        /// One building with one storey and two walls: type 0, 0.3 thick, from (0,0) to (5,0); and
        /// type 2, 0.1 thick, from (5,0) to (5,4).
        /// </summary>
        const string House = @"<ArCon><Building><Name>House</Name>
<Story><Name>Ground floor</Name><BaseHeight>0</BaseHeight><Ceiling><Height>2.5</Height><Thickness>0.2</Thickness></Ceiling>
<Wall><Type>0</Type><Thickness>0.3</Thickness><Height>2.6</Height><Point2D><x>0</x><y>0</y></Point2D><Point2D><x>5</x><y>0</y></Point2D></Wall>
<Wall><Type>2</Type><Thickness>0.1</Thickness><Height>2.6</Height><Point2D><x>5</x><y>0</y></Point2D><Point2D><x>5</x><y>4</y></Point2D></Wall>
</Story></Building></ArCon>";

        /// <summary>The import into the document of the running window: the building and its storey take the file's
        /// names and the storey gets the file's walls, an outer and an inner one.</summary>
        [Fact]
        public void AnXmlFileIsImportedIntoTheActiveDocument()
        {
            Exception failure = null;
            // An exception on another thread would not reach xUnit as a test failure, so it is
            // stored in failure and rethrown after Join.
            Thread ui = new Thread(() => { try { Import(); } catch (Exception e) { failure = e; } });
            // The WinForms window needs a single-threaded apartment.
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            // Waits at most 300000 ms (five minutes); Join returns false while the thread is still
            // running.
            Assert.True(ui.Join(300000), "the import did not end");
            if (failure != null)
                throw new Exception("the import failed", failure);
        }

        static void Import()
        {
            Torvolio.PrilaZo.GlobalConfig.Initialize();
            Torvolio.PrilaZo.VersionResources.Initialize();
            IOManager.Initialize();
            Torvolio.PrilaZo.GlobalConfig.ReadExeConfigFile();
            CyApp.Initialize();
            CyApp.RegisterCoreBaseObjectTypes();
            CyApp.RegisterCoreBaseProperties();
            Torvolio.CyVisu.Public.SceneManager.StartupInitialize();
            CyApp.OnAppInitialized();
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml");
            File.WriteAllText(file, House);
            using (MDIParent window = new MDIParent())
            {
                window.Show();
                // DoEvents handles the window messages queued by New before the import reads
                // CyApp.ActiveDocument.
                window.InvokeToolClickEvent("New");
                System.Windows.Forms.Application.DoEvents();
                // The loader type is found by its full name in the plug-in's assembly, created
                // with its parameterless constructor, and its Load is called with the file path
                // and the active document.
                object loader = Activator.CreateInstance(typeof(ArConXmlImport).Assembly.GetType("ArConImport.ArConXmlLoader"));
                loader.GetType().GetMethod("Load").Invoke(loader, new object[] { file, CyApp.ActiveDocument });

                BBuilding building = AECManager.GetEnvironment(CyApp.ActiveDocument).Buildings.Cast<BBuilding>().Single();
                Assert.Equal("House", building.Props.ObjectName);
                BStory story = building.Stories.Cast<BStory>().Single();
                Assert.Equal("Ground floor", story.Props.ObjectName);
                BaseWall[] walls = story.GetObjects(false).OfType<BaseWall>().ToArray();
                // Thicknesses are rounded to three places so they compare exactly with 0.3 and
                // 0.1; the walls are expected in file order.
                Assert.Equal(new[] { 0.3, 0.1 }, walls.Select(w => Math.Round(w.Thickness, 3)));
                // file types 0 and 1 are normal walls, higher ones interior walls
                Assert.Equal(new[] { Torvolio.CaltaRa.Elements.WallType.Normal, Torvolio.CaltaRa.Elements.WallType.Interior }, walls.Select(w => w.Props.WallType).ToArray());
            }
            File.Delete(file);
        }
    }
}
