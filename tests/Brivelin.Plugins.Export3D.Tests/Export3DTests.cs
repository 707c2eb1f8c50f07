using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyVisu.Files;
using Torvolio.PrilaZo.IO;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Brivelin.Plugins.Export3D.Tests
{
    /// <summary>The main window as CyCore sees it (IMDIParent): it keeps the plug-in menu entries it is given.</summary>
    class MainWindow : RealProxy
    {
        public static readonly List<PlugInMenuEntry> Entries = new List<PlugInMenuEntry>();

        MainWindow() : base(typeof(IMDIParent)) { }

        public static void Set()
        {
            if (Application.MDIParent == null) Application.MDIParent = (IMDIParent)new MainWindow().GetTransparentProxy();
        }

        public override IMessage Invoke(IMessage msg)
        {
            IMethodCallMessage call = (IMethodCallMessage)msg;
            if (call.MethodName == "AddPlugInMenuEntry") Entries.Add((PlugInMenuEntry)call.Args[0]);
            Type type = ((MethodInfo)call.MethodBase).ReturnType;
            object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
            return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
        }
    }

    public class Export3DTests
    {
        /// <summary>The host finds and creates the plug-in; it offers each file type of the 3D model writers in the 3D output menu.</summary>
        [Fact]
        public void HostLoadsPlugInWhichOffersEachModelFormatInThe3DOutputMenu()
        {
            MainWindow.Set();
            WriterList writers = IOManager.IORegistry[CyFileType.Mesh].Writers;
            if (!writers.Cast<IWriter>().Any(w => w is CYGObjectWriter)) writers.Add(new CYGObjectWriter());
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(Export3D).Assembly.Location, Path.Combine(dir, "Brivelin.Plugins.Export3D.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Single(d => d.PlugIn.GetType().FullName == typeof(Export3D).FullName);
                Assert.Equal("3D Export", data.PlugIn.Name);
                Application.InitializePlugIns();
                Assert.True(data.Initialized);

                string[] expected = ((IWriter)writers.Cast<IWriter>().First(w => w is CYGObjectWriter)).SupportedFileTypes
                    .Cast<IFileTypeDescription>().Select(d => d.Description).ToArray();
                PlugInMenuEntry[] mine = MainWindow.Entries.Where(e => e.PlugIn == data.PlugIn).ToArray();
                Assert.NotEmpty(expected);
                Assert.Equal(expected, mine.Select(e => e.Name));
                Assert.All(mine, e => Assert.Equal(SubMenuCategories.Output3DOutput, e.SubCategory));
                Assert.All(mine, e => Assert.Equal(MenuCategories.Output, e.Category));
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }
    }
}
