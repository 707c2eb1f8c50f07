using System.Linq;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCore;
using Torvolio.CyCore.Guides;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class ViewOptionsTests
    {
        /// <summary>A guide drawn in a plan view (Guides > range, perpendicular) is shown; View > Show guides
        /// takes it out of the view, a second click brings it back.</summary>
        [Fact]
        public void ShowGuidesHidesAndShowsTheDrawnGuides()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                View2D view = (View2D)window.ActiveMdiChild;
                window.InvokeToolClickEvent("GuideRange");
                window.InvokeToolClickEvent("GuideHow5");
                foreach (double[] p in new[] { new[] { 0.0, 0.0 }, new[] { 4.0, 0.0 }, new[] { 1.0, 3.0 } })
                    ProgramWindow.Point(p[0], p[1]);
                CyApp.ActiveDocument.ToolStack.AbortAllTools();
                BGuide guide = view.ActiveFoil.BaseObjectList.OfType<BGuide>().Single();
                ViewMan2D viewMan = (ViewMan2D)view.ViewMap.ViewMan;
                bool shown = CyApp.Settings.Common.ShowGuides;
                Assert.Equal(shown, viewMan.ObjectV2DDictionary.ContainsKey(guide));

                window.InvokeToolClickEvent("ShowGuides");
                Assert.Equal(!shown, CyApp.Settings.Common.ShowGuides);
                Assert.Equal(!shown, viewMan.ObjectV2DDictionary.ContainsKey(guide));
                window.InvokeToolClickEvent("ShowGuides");
                Assert.Equal(shown, viewMan.ObjectV2DDictionary.ContainsKey(guide));
            });
        }

        /// <summary>Guide Range chosen in the Guides popup, then the popup's own button clicked again (it starts the
        /// checked guide): Two Points draws a range from the first to the second point, as the range chosen directly
        /// does, not an endless guide line.</summary>
        [Fact]
        public void TheGuidesPopupStartsTheCheckedGuideRange()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                View2D view = (View2D)window.ActiveMdiChild;
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                ((StateButtonTool)bars.Tools["GuideRange"]).Checked = true;
                CyApp.ActiveDocument.ToolStack.AbortAllTools();

                window.InvokeToolClickEvent("Guides");
                window.InvokeToolClickEvent("GuideHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                CyApp.ActiveDocument.ToolStack.AbortAllTools();
                BGuide guide = view.ActiveFoil.BaseObjectList.OfType<BGuide>().Single();
                Assert.Equal(GuideLineExtensionType.SraightLineTwoPoint, guide.ExtensionType);
            });
        }

        /// <summary>View > Refresh view repaints the active plan view.</summary>
        [Fact]
        public void RefreshViewRepaintsTheActiveView()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                View2D view = (View2D)window.ActiveMdiChild;
                int paints = 0;
                ((ViewMap2D)view.ViewMap).ViewControl.Paint += (sender, e) => paints++;
                window.InvokeToolClickEvent("RefreshView");
                Assert.True(paints > 0);
            });
        }

        /// <summary>Right-click in the plan > Visibility: the dialog shows the kinds of objects and the foils, all
        /// ticked; a kind and a foil unticked and OK are left out of the view, ticked again and OK are shown again
        /// (the dialog had no page: "The object has no pages to show.").</summary>
        [Fact]
        public void TheVisibilityDialogLeavesOutAKindAndAFoilAndShowsThemAgain()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                View2D view = (View2D)window.ActiveMdiChild;
                Visibility visibility = view.ViewMap.ViewMan.ViewVisibilities;
                System.Type kind = null;
                BFoil foil = null;
                foreach (bool shown in new[] { false, true })
                {
                    System.Windows.Forms.ContextMenu menu = new System.Windows.Forms.ContextMenu();
                    ((ViewMapGeo)view.ViewMap).OnMouseUp(view, new System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Right, 1, 10, 10, 0), menu);
                    System.Collections.Generic.List<string> answered = ProgramWindow.Answering(form =>
                    {
                        var trees = ProgramWindow.AllControls(form).OfType<System.Windows.Forms.TreeView>().ToList();
                        if (trees.Count < 2)
                            return ProgramWindow.Confirm(form);
                        var all = trees.SelectMany(t => t.Nodes.Cast<System.Windows.Forms.TreeNode>().SelectMany(Below)).ToList();
                        var kindNode = all.First(n => n.Tag is System.Type && (kind == null || n.Tag == kind));
                        var foilNode = all.First(n => n.Tag is BFoil);
                        Assert.Equal(!shown, kindNode.Checked && foilNode.Checked);
                        kind = (System.Type)kindNode.Tag;
                        foil = (BFoil)foilNode.Tag;
                        kindNode.Checked = foilNode.Checked = shown;
                        return ProgramWindow.Confirm(form);
                    }, () => menu.MenuItems.Cast<System.Windows.Forms.MenuItem>().Single(m => m.Text == "Visibility").PerformClick());
                    Assert.Single(answered);
                    Assert.Equal(!shown, visibility.ExcludedBaseObjectTypes.Contains(kind));
                    Assert.Equal(!shown, visibility.ExcludedFoils.Contains(foil));
                }
            });
        }

        /// <summary>Right-click in the plan > Properties: the view's dialog, as large as its largest page (the view's
        /// roof and stair representation), lies on the screen with its OK button (its page stood 1920 pixels
        /// high: the dialog ran off the screen).</summary>
        [Fact]
        public void TheViewsPropertiesDialogLiesOnTheScreen()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                View2D view = (View2D)window.ActiveMdiChild;
                System.Windows.Forms.ContextMenu menu = new System.Windows.Forms.ContextMenu();
                ((ViewMapGeo)view.ViewMap).OnMouseUp(view, new System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Right, 1, 10, 10, 0), menu);
                System.Drawing.Rectangle bounds = System.Drawing.Rectangle.Empty;
                ProgramWindow.Answering(form =>
                {
                    Assert.Single(ProgramWindow.AllControls(form).OfType<Torvolio.CaltaRa.ViewAECPropertiesPage>());
                    bounds = form.Bounds;
                    return ProgramWindow.Confirm(form);
                }, () => menu.MenuItems.Cast<System.Windows.Forms.MenuItem>().Single(m => m.Text == "Properties").PerformClick());
                Assert.True(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Contains(bounds), bounds.ToString());
            });
        }

        static System.Collections.Generic.IEnumerable<System.Windows.Forms.TreeNode> Below(System.Windows.Forms.TreeNode node) =>
            new[] { node }.Concat(node.Nodes.Cast<System.Windows.Forms.TreeNode>().SelectMany(Below));
    }
}
