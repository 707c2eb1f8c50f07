using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.AshWeb.Tests
{
    /// <summary>The main window as CyCore sees it (IMDIParent): it keeps the calls it gets.</summary>
    class MainWindow : RealProxy
    {
        public static readonly List<IMethodCallMessage> Calls = new List<IMethodCallMessage>();

        MainWindow() : base(typeof(IMDIParent)) { }

        public static void Set()
        {
            if (Application.MDIParent == null) Application.MDIParent = (IMDIParent)new MainWindow().GetTransparentProxy();
        }

        public override IMessage Invoke(IMessage msg)
        {
            IMethodCallMessage call = (IMethodCallMessage)msg;
            Calls.Add(call);
            Type type = ((MethodInfo)call.MethodBase).ReturnType;
            object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
            return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
        }
    }

    public class AshWebTests
    {
        /// <summary>The host loads the plug-in; it adds its menu, the training videos entry (also to the help ribbon)
        /// and one entry per item of the service's lists, of which the registration library offers none.</summary>
        [Fact]
        public void HostLoadsPlugInWhichAddsItsMenusAndTheServiceItems()
        {
            MainWindow.Set();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(AshWeb).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.AshWeb.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Single(d => d.PlugIn.GetType().FullName == typeof(AshWeb).FullName);
                Application.InitializePlugIns();
                Assert.True(data.Initialized);

                Assert.Equal("Online", MainWindow.Calls.Single(c => c.MethodName == "PlugInMenubarAddMenu").Args[1]);
                PlugInMenuEntry entry = (PlugInMenuEntry)MainWindow.Calls.Single(c => c.MethodName == "AddPlugInMenuEntry").Args[0];
                Assert.Equal("Training videos", entry.Name);
                Assert.Equal(MenuCategories.Help, entry.Category);
                Assert.Equal(new object[] { entry.Key, "Help", "GeneralHelp" }, MainWindow.Calls.Single(c => c.MethodName == "RibbonTabAddExistingTool").Args);
                MenuEntryList deferred = (MenuEntryList)MainWindow.Calls.Single(c => c.MethodName == "PlugInMenubarAddMenuEntries").Args[2];
                Assert.Empty(deferred);
                RibbonTabData tab = (RibbonTabData)MainWindow.Calls.Single(c => c.MethodName == "AddRibbonTabWithExistingTools").Args[0];
                Assert.Equal("My Account", tab.RibbonText);
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }
    }
}
