using System.Linq;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.Tests;
using Torvolio.ZenlaFen;

namespace Torvolio.CaltaRa.Tests
{
    /// <summary>The program as its window starts it; a new document of the window (File/New) whose building elements
    /// are drawn in a plan view (Window > New 2D view).</summary>
    static class Model
    {
        public static void Start()
        {
            ProgramWindow.Window.GetType();
        }

        /// <summary>Runs on the window's thread; returns the new document's story.</summary>
        public static BStory NewDocument(MDIParent window)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            return AECManager.GetEnvironment(Application.ActiveDocument).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
        }
    }
}
