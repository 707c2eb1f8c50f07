using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.ConstructionalParts.Tests
{
    /// <summary>The start as Main runs it; the window (IMDIParent) keeps the categories the plug-ins add and
    /// otherwise does nothing.</summary>
    class MainWindow : RealProxy
    {
        MainWindow() : base(typeof(IMDIParent)) { }

        public static readonly List<CategoryToolsData> Categories = new List<CategoryToolsData>();

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            if (call.MethodName == "CategoryAddTools")
                Categories.Add((CategoryToolsData)call.Args[0]);
            Type t = ((MethodInfo)call.MethodBase).ReturnType;
            return new ReturnMessage(t.IsValueType && t != typeof(void) ? Activator.CreateInstance(t) : null, null, 0, null, call);
        }

        public static void Start()
        {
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
    }

    public class ConstructionalPartsTests
    {
        /// <summary>The host finds the plug-in built into the program's plug-in folder (bin/PlugIns) and initializes
        /// it: it adds its category of constructional part tools to the window.</summary>
        [Fact]
        public void HostInitializesThePlugInWhichAddsItsToolCategory()
        {
            MainWindow.Start();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string plugIns = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "PlugIns");
            File.Copy(Path.Combine(plugIns, "Torvolio.PlugIns.ConstructionalParts.dll"), Path.Combine(dir, "Torvolio.PlugIns.ConstructionalParts.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().Namespace == "Torvolio.PlugIns.ConstructionalParts");
                Application.InitializePlugIns();
                Assert.True(data.Initialized);
                CategoryToolsData category = MainWindow.Categories.First(c => c.CategoryPlugIn == data.PlugIn);
                Assert.Equal("Constructional parts", category.CategoryName);
                Assert.NotEmpty(category.CategoryTools);
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }
    }
}
