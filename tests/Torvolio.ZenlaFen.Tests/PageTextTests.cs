using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.ZenlaFen.Tests
{
    /// <summary>The dialogs and pages that the program opens, created as it creates them and shown: every visible
    /// label, group, button, option item, tab and column header says what it is. (Their resources gave many no
    /// text, or only their own name spelt out: "Grp coordinates", "label1", "Ultra tab1", "ColumnHeader", "0", "Default Item".)</summary>
    public partial class PageTextTests
    {
        /// <summary>The core, catalog, 2D graphics, converter and settings dialogs and pages.</summary>
        [Fact]
        public void TheCoreDialogsNameEachControl()
        {
            Check(Core);
        }

        /// <summary>The building plug-ins' property pages and dialogs.</summary>
        [Fact]
        public void TheBuildingPlugInsPagesNameEachControl()
        {
            Check(Building);
        }

        /// <summary>A page to check; the names are of labels that the code fills when it shows a value (and of a
        /// frame that only gives a form its background).</summary>
        static Tuple<Func<Control>, string[]> Page(Func<Control> make, params string[] filledByCode)
        {
            return Tuple.Create(make, filledByCode);
        }

        static Control Create(string typeName, params object[] args)
        {
            return PageLayoutTests.Create(typeName, args);
        }

        static void Check(IEnumerable<Tuple<Func<Control>, string[]>> pages)
        {
            List<string> unnamed = new List<string>();
            ProgramWindow.Run(window =>
            {
                foreach (Tuple<Func<Control>, string[]> entry in pages)
                {
                    Control page = entry.Item1();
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
                        Read(page, entry.Item2, found);
                        // the controls of each tab, as a click on the tab shows them
                        foreach (Control tabs in ProgramWindow.AllControls(page).Where(c => c.Visible).ToList())
                            if (tabs is TabControl tabControl)
                                foreach (TabPage tab in tabControl.TabPages)
                                {
                                    tabControl.SelectedTab = tab;
                                    Read(tab, entry.Item2, found);
                                }
                            else if (tabs is Infragistics.Win.UltraWinTabControl.UltraTabControlBase ultraTabs)
                                foreach (Infragistics.Win.UltraWinTabControl.UltraTab tab in ultraTabs.Tabs.Cast<Infragistics.Win.UltraWinTabControl.UltraTab>().Where(t => t.Visible).ToList())
                                {
                                    ultraTabs.SelectedTab = tab;
                                    Read(tab.TabPage, entry.Item2, found);
                                }
                    }
                    finally
                    {
                        form.Close();
                        form.Dispose();
                    }
                    unnamed.AddRange(found.Distinct().Select(f => page.GetType().Name + ": " + f));
                }
            });
            Assert.True(unnamed.Count == 0, string.Join("\n", unnamed));
        }

        static void Read(Control root, string[] filledByCode, List<string> found)
        {
            foreach (Control control in ProgramWindow.AllControls(root).Where(c => c.Visible && !filledByCode.Contains(c.Name) && !OwnPart(c)))
            {
                if (control is TabControl tabs)
                    found.AddRange(tabs.TabPages.Cast<TabPage>().Where(t => !Says(t.Text, t.Name)).Select(t => t.Name + "='" + t.Text + "'"));
                else if (control is Infragistics.Win.UltraWinTabControl.UltraTabControlBase ultraTabs)
                    found.AddRange(ultraTabs.Tabs.Cast<Infragistics.Win.UltraWinTabControl.UltraTab>().Where(t => t.Visible && !Says(t.Text, t.Key)).Select(t => t.Key + "='" + t.Text + "'"));
                else if (control is ListView list)
                    found.AddRange(list.Columns.Cast<ColumnHeader>().Where(c => c.Width > 0 && !Says(c.Text, c.Name)).Select(c => control.Name + "." + c.Name + "='" + c.Text + "'"));
                else if (control is DataGridView grid)
                    found.AddRange(grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible && grid.ColumnHeadersVisible && !Says(c.HeaderText, c.Name)).Select(c => control.Name + "." + c.Name + "='" + c.HeaderText + "'"));
                else if (control is Torvolio.CyGUI.Base.CyListBar bar)
                    found.AddRange(bar.Items.Cast<Torvolio.CyGUI.Base.CyListBarItem>().Where(i => !Says(i.Caption, i.Name)).Select(i => control.Name + "." + i.Name + "='" + i.Caption + "'"));
                else if ((control is Label label && label.Image == null || control is GroupBox || control is ButtonBase button && button.Image == null)
                    && !Says(control.Text, control.Name))
                    found.Add(control.Name + "='" + control.Text + "'");
            }
        }

        /// <summary>A part that shows no text on any page: a dialog's button bar, a group drawn as a dividing line,
        /// a numeric field's slider button, a text field's drop-down button, the parts of a property grid, a texture
        /// selector's "..." button.</summary>
        static bool OwnPart(Control control)
        {
            for (Control parent = control.Parent; parent != null; parent = parent.Parent)
                if (parent is PropertyGrid || parent is Infragistics.Win.UltraWinEditors.UltraTextEditor || parent is Torvolio.CyCore.Graphics3D.TextureTransformSelector)
                    return true;
            return control.Name == "defaultGroup" || control is GroupBox && control.Height < control.Font.Height
                || control is Torvolio.CyGUI.Controls.NumericDropDown;
        }

        /// <summary>A text that says something: not empty, not the control's own name spelt out, not a designer's
        /// default name and not a bare number.</summary>
        static bool Says(string text, string name)
        {
            string letters = Regex.Replace(text ?? "", "[^A-Za-z0-9]", "").ToLowerInvariant();
            return (text ?? "").Trim().Length > 0 && !Regex.IsMatch(text.Trim(), "^[0-9]+$")
                && letters != Regex.Replace(name ?? "", "[^A-Za-z0-9]", "").ToLowerInvariant()
                && !Regex.IsMatch(letters, "^(label|ultralabel|ultratab|columnheader|groupbox|button|checkbox|radiobutton|tabpage|valuelistitem|defaultitem)[0-9]*$");
        }
    }
}
