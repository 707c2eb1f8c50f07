using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.ZenlaFen.Tests
{
    /// <summary>The dialogs and pages that the program opens, created as it creates them and shown: no visible
    /// control stands outside its parent, is smaller than 8 pixels or lies over a sibling, and no label stands
    /// beside nothing, on any tab. (Their resources held only texts: every control stood at its parent's corner,
    /// one over the other; the sill page's labels stood rows below their fields.)</summary>
    public partial class PageLayoutTests
    {
        /// <summary>The core, catalog, 2D graphics, converter and settings dialogs and pages.</summary>
        [Fact]
        public void TheCoreDialogsShowEachControlInItsPlace()
        {
            Check(Core.Concat(Catalog).Concat(Gui));
        }

        /// <summary>The building plug-ins' property pages and dialogs.</summary>
        [Fact]
        public void TheBuildingPlugInsPagesShowEachControlInItsPlace()
        {
            Check(Building.Concat(Roof).Concat(Terrain));
        }

        /// <summary>A page or dialog of a loaded part (a plug-in's too), made with the constructor that takes
        /// these arguments.</summary>
        internal static Control Create(string typeName, params object[] args)
        {
            Type type = AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(typeName)).FirstOrDefault(t => t != null);
            Assert.True(type != null, typeName + " is not loaded");
            return (Control)Activator.CreateInstance(type, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, args, null);
        }

        static void Check(IEnumerable<Func<Control>> pages)
        {
            List<string> misplaced = new List<string>();
            ProgramWindow.Run(window =>
            {
                foreach (Func<Control> make in pages)
                {
                    Control page = make();
                    Form form = page as Form ?? new Form { ClientSize = page.Size };
                    if (form != page)
                        form.Controls.Add(page);
                    form.StartPosition = FormStartPosition.Manual;
                    form.ShowInTaskbar = false;
                    List<string> found = new List<string>();
                    try
                    {
                        form.Show();
                        System.Windows.Forms.Application.DoEvents();
                        ProgramWindow.Misplaced(page, found);
                        Alone(page, found);
                        foreach (Control tabs in ProgramWindow.AllControls(page).Where(c => c.Visible).ToList())
                        {
                            if (tabs is TabControl tabControl)
                                foreach (TabPage tab in tabControl.TabPages)
                                {
                                    tabControl.SelectedTab = tab;
                                    ProgramWindow.Misplaced(tab, found);
                                    Alone(tab, found);
                                }
                            else if (tabs is Infragistics.Win.UltraWinTabControl.UltraTabControlBase ultraTabs)
                                foreach (Infragistics.Win.UltraWinTabControl.UltraTab tab in ultraTabs.Tabs.Cast<Infragistics.Win.UltraWinTabControl.UltraTab>().Where(t => t.Visible).ToList())
                                {
                                    ultraTabs.SelectedTab = tab;
                                    ProgramWindow.Misplaced(tab.TabPage, found);
                                    Alone(tab.TabPage, found);
                                }
                        }
                    }
                    finally
                    {
                        form.Close();
                        form.Dispose();
                    }
                    misplaced.AddRange(found.Distinct().Select(f => page.GetType().Name + ": " + f));
                }
            });
            Assert.True(misplaced.Count == 0, string.Join("\n", misplaced));
        }

        /// <summary>Labels with a text that no other control of their group stands beside (none crosses their middle),
        /// in a group where a control right of their end stands beside nothing too: a label a row away from its field.</summary>
        static void Alone(Control parent, List<string> alone)
        {
            List<Control> shown = parent.Controls.Cast<Control>().Where(c => c.Visible).ToList();
            Func<Control, bool> lone = control => !shown.Any(c => c != control && c.Top <= control.Top + control.Height / 2 && c.Bottom > control.Top + control.Height / 2);
            foreach (Control control in shown)
                if (control is Label && control.Text.Length > 0 && lone(control) && shown.Any(c => !(c is Label) && c.Left >= control.Right && lone(c)))
                    alone.Add(parent.Name + "." + control.Name + control.Bounds + " beside nothing");
                else if (control is GroupBox || control.GetType() == typeof(Panel))
                    Alone(control, alone);
        }
    }
}
