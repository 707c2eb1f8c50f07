using System.Linq;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SolidConstruction.Tests
{
    public class SolidConstructionTests
    {
        /// <summary>Shows the Solid constructions category and clicks one of its tools (or one in its popups).</summary>
        static void Click(MDIParent window, string caption)
        {
            UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
            window.InvokeToolClickEvent(toolbars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Solid constructions").Key);
            window.InvokeToolClickEvent(toolbars.Toolbars["What"].Tools.Cast<ToolBase>().Where(t => t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False)
                .SelectMany(t => t is PopupMenuTool menu ? new[] { t }.Concat(menu.Tools.Cast<ToolBase>()) : new[] { t })
                .First(t => t.SharedProps.Caption == caption).Key);
        }

        /// <summary>In a plan view the box tool places a box per click; the difference tool, given the two boxes
        /// overlapping by half (a click on an edge of each), replaces them by one solid of half a box's volume.</summary>
        [Fact]
        public void BoxToolPlacesBoxesAndTheDifferenceToolCutsOneFromTheOther()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                BFoil foil = Application.ActiveFoil;
                View2D view = (View2D)window.ActiveMdiChild;
                Vector3 centre = ((ViewMapGeo)view.ViewMap).DCtoWC(new System.Drawing.Point(view.ClientSize.Width / 3, view.ClientSize.Height / 2));
                Click(window, "Box");
                ProgramWindow.Point(centre.x, centre.y);
                BaseSolidConstruction first = foil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                IBounds box = first.Solids.GetBounds();
                double width = box.BoxMax.x - box.BoxMin.x, volume = first.Solids[0].Volume();
                Assert.True(volume > 0);
                ProgramWindow.Point(centre.x + width / 2, centre.y);
                Application.ActiveDocument.ToolStack.AbortAllTools();
                Assert.Equal(2, foil.BaseObjectList.OfType<BaseSolidConstruction>().Count());

                Click(window, "Difference of solids");
                foreach (Vector3 edge in new[] { new Vector3(box.BoxMin.x + width / 4, box.BoxMin.y, 0), new Vector3(box.BoxMax.x + width / 4, box.BoxMax.y, 0) })
                {
                    System.Drawing.Point pixel = ((ViewMapGeo)view.ViewMap).WCtoDC(edge);
                    ProgramWindow.Mouse(view, "MouseMove", pixel.X, pixel.Y, System.Windows.Forms.MouseButtons.None);
                    ProgramWindow.Click(view, pixel.X, pixel.Y);
                }

                BaseSolidConstruction result = foil.BaseObjectList.OfType<BaseSolidConstruction>().Single();
                Assert.Equal(volume / 2, result.Solids[0].Volume(), 6);
                Assert.Equal(box.BoxMin.x, result.Solids.GetBounds().BoxMin.x, 6);
                Assert.Equal(box.BoxMin.x + width / 2, result.Solids.GetBounds().BoxMax.x, 6);
            });
        }
    }
}
