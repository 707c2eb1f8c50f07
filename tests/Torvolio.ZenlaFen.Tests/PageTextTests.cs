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
    /// text, or only their own name spelt out: "Grp coordinates", "label1", "Ultra tab1", "ColumnHeader", "0".)</summary>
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

        /// <summary>A page to check; the names are of labels that the code fills when it shows a value.</summary>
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
                        foreach (Control control in ProgramWindow.AllControls(page).Where(c => c.Visible && !entry.Item2.Contains(c.Name)))
                        {
                            if (control is TabControl tabs)
                                found.AddRange(tabs.TabPages.Cast<TabPage>().Where(t => !Says(t.Text, t.Name)).Select(t => t.Name + "='" + t.Text + "'"));
                            else if (control is Infragistics.Win.UltraWinTabControl.UltraTabControlBase ultraTabs)
                                found.AddRange(ultraTabs.Tabs.Cast<Infragistics.Win.UltraWinTabControl.UltraTab>().Where(t => t.Visible && !Says(t.Text, t.Key)).Select(t => t.Key + "='" + t.Text + "'"));
                            else if (control is ListView list)
                                found.AddRange(list.Columns.Cast<ColumnHeader>().Where(c => c.Width > 0 && !Says(c.Text, c.Name)).Select(c => control.Name + "." + c.Name + "='" + c.Text + "'"));
                            else if (control is DataGridView grid)
                                found.AddRange(grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible && grid.ColumnHeadersVisible && !Says(c.HeaderText, c.Name)).Select(c => control.Name + "." + c.Name + "='" + c.HeaderText + "'"));
                            else if ((control is Label label && label.Image == null || control is GroupBox || control is ButtonBase button && button.Image == null)
                                && !Says(control.Text, control.Name))
                                found.Add(control.Name + "='" + control.Text + "'");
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

        /// <summary>A text that says something: not empty, not the control's own name spelt out, not a designer's
        /// default name and not a bare number.</summary>
        static bool Says(string text, string name)
        {
            string letters = Regex.Replace(text ?? "", "[^A-Za-z0-9]", "").ToLowerInvariant();
            return (text ?? "").Trim().Length > 0 && !Regex.IsMatch(text.Trim(), "^[0-9]+$")
                && letters != Regex.Replace(name ?? "", "[^A-Za-z0-9]", "").ToLowerInvariant()
                && !Regex.IsMatch(letters, "^(label|ultralabel|ultratab|columnheader|groupbox|button|checkbox|radiobutton|tabpage)[0-9]*$");
        }
    }
}
