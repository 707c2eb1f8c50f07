using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PlugIns.Quantities.Export;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Quantities.Tests
{
    /// <summary>The start as Main runs it; the window (IMDIParent) takes every call and does nothing;
    /// a new document as NewDocument makes it, made the active one as activating its view does.</summary>
    class MainWindow : RealProxy
    {
        MainWindow() : base(typeof(IMDIParent)) { }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            Type t = ((MethodInfo)call.MethodBase).ReturnType;
            return new ReturnMessage(t.IsValueType && t != typeof(void) ? Activator.CreateInstance(t) : null, null, 0, null, call);
        }

        static bool started;

        public static BStory NewDocument()
        {
            if (!started)
            {
                started = true;
                PrilaZo.GlobalConfig.Initialize();
                PrilaZo.VersionResources.Initialize();
                PrilaZo.IO.IOManager.Initialize();
                PrilaZo.GlobalConfig.ReadExeConfigFile();
                Application.Initialize();
                Application.RegisterCoreBaseObjectTypes();
                Application.RegisterCoreBaseProperties();
                CyVisu.Public.SceneManager.StartupInitialize();
                Application.MDIParent = (IMDIParent)new MainWindow().GetTransparentProxy();
                AECManager.Initialize();
            }
            var doc = new Document();
            Application.DocList.Add(doc);
            doc.AddFoil(new BFoilInternal(doc, "Work", new WorkingPlane("Work")), true);
            doc.AddFoil(new BFoilShell(doc, new WorkingPlane("Shell")), true);
            doc.DocUndoManager.Activate();
            typeof(DocumentManager).GetMethod("OnDocumentCreated", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(Application.DocManager, new object[] { new DocumentEventArgs(doc) });
            typeof(Application).GetField("_activeDoc", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, doc);
            return AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
        }
    }

    /// <summary>The apartment's WoflV page as the dialog fills it from its data and writes it back.</summary>
    class WoflVPage : ApartmentWoflVPropertiesPage
    {
        public CyGUI.Base.UpdateDialogDataResult Update(bool toData) { return UpdateDialogData(toData); }
    }

    public class QuantitiesTests
    {
        /// <summary>The host finds and creates the plug-in built into the program's plug-in folder (bin/PlugIns);
        /// its Initialize refuses this host, whose application guid is not the one the plug-in asks for.</summary>
        [Fact]
        public void HostCreatesThePlugInWhoseHostCheckRefusesThisApplication()
        {
            MainWindow.NewDocument();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string plugIns = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "PlugIns");
            File.Copy(Path.Combine(plugIns, "Torvolio.PlugIns.Quantities.dll"), Path.Combine(dir, "Torvolio.PlugIns.Quantities.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(Quantities).FullName);
                Assert.Equal("Quantities", data.PlugIn.Name);
                Application.InitializePlugIns();
                Assert.False(data.Initialized);
                Assert.Contains(Application.PlugInHost.LoadErrors, m => m.EndsWith(new InvalidHostAppException().Message));
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>The apartment's WoflV page shows the enclosed flag of new WoflV data, writes the user's
        /// change back (the data is then kept: no longer new) and refuses data of another kind.</summary>
        [Fact]
        public void ApartmentWoflVPageEditsTheEnclosedFlag()
        {
            var props = new ApartmentWoflVProperties();
            var page = new WoflVPage();
            page.SetDataReference(props);
            var check = (System.Windows.Forms.CheckBox)page.Controls["chkIsEnclosed"];

            Assert.Equal(CyGUI.Base.UpdateDialogDataResult.DialogUpdated, page.Update(false));
            Assert.True(check.Checked);
            Assert.True(props.IsNew);

            check.Checked = false;
            Assert.Equal(CyGUI.Base.UpdateDialogDataResult.DataValidated, page.Update(true));
            Assert.False(props.IsEnclosed);
            Assert.False(props.IsNew);

            page.SetDataReference(new ApartmentProperties());
            Assert.Equal(CyGUI.Base.UpdateDialogDataResult.DataTypeInvalid, page.Update(false));
        }

        /// <summary>The room book's entry of a 4 m x 5 m room lists its floor area with the formula and its area type.</summary>
        [Fact]
        public void RoomBookEntryOfARoomListsItsArea()
        {
            BStory story = MainWindow.NewDocument();
            var contour = new Poly2(4, true);
            contour.Points.Add(new Vector2(0, 0));
            contour.Points.Add(new Vector2(0, 5));
            contour.Points.Add(new Vector2(4, 5));
            contour.Points.Add(new Vector2(4, 0));
            var room = new BRoom(story.Document, story, contour, new WallSegmentList());
            story.AddRoom(room, story.CurrentFoil, Document.UndoMode.None);
            // the installed DIN 277 area type table names the room's area type
            string entry = room.AreaProps.AreaTypeEntry;
            AECManager.AecTables.SuppressPersistence = true;
            AECManager.AecTables[entry.Substring(entry.IndexOf('\\') + 1), "LocalizedName"] = "Living room";

            var info = new RoomInfo(room);

            Assert.Equal(20.0, info.AreaFloor, 6);
            Assert.False(string.IsNullOrEmpty(info.AreaFormulaFloor));
            Assert.Equal("Living room", info.RoomType);
        }
    }
}
