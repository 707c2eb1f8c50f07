using System;
using System.Collections;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Xunit;

namespace Torvolio.CyGUI.Tests
{
    public class DialogTests
    {
        /// <summary>Each page shows its data, the user edits one; OK copies the edits back, Cancel drops them.</summary>
        [Theory]
        [InlineData(true, "new")]
        [InlineData(false, "old")]
        public void PageEditsAreAppliedOnOkOnly(bool ok, string expected)
        {
            NameData first = new NameData { Name = "old" };
            NameData second = new NameData { Name = "other" };
            string shown = null;
            using (CyListDialog dialog = new CyListDialog())
            {
                dialog.Shown += (s, e) => dialog.BeginInvoke((Action)(() =>
                {
                    NamePage page = (NamePage)dialog.PageContainer.SelectedPageNode.DialogPage;
                    shown = page.Box.Text;
                    page.Box.Text = "new";
                    (ok ? dialog.AcceptButton : dialog.CancelButton).PerformClick();
                }));
                DialogResult result = dialog.ShowDialog(new ArrayList { first, second });
                Assert.Equal(ok ? DialogResult.OK : DialogResult.Cancel, result);
            }
            Assert.Equal("old", shown);
            Assert.Equal(expected, first.Name);
            Assert.Equal("other", second.Name);
        }

        [Theory]
        [InlineData(false, "B")]
        [InlineData(true, "A")]
        public void PageActivatingCanKeepTheOldPage(bool cancel, string expected)
        {
            using (CyListDialog dialog = new CyListDialog())
            {
                CyDialogPageContainer pages = dialog.PageContainer;
                pages.PageNodes.Add(new NamePage { Text = "A" });
                pages.PageNodes.Add(new NamePage { Text = "B" });
                pages.SelectedPageNode = pages.PageNodes[0];
                pages.PageActivating += (s, e) => e.Cancel = cancel;
                pages.SelectedPageNode = pages.PageNodes[1];
                Assert.Equal(expected, pages.SelectedPageNode.Text);
            }
        }

        [Fact]
        public void DefaultButtonStoresThePageValuesAsDefaults()
        {
            NameData data = new NameData { Name = "stored " + Guid.NewGuid() };
            NamePage page = new NamePage();
            page.SetDataReference(data);
            // kept in memory: the user's configuration file is not written
            GlobalConfig.UserConfig.SuppressPersistence = true;
            page.OnApplyDefaults(new CyDialogDefaultsEventArgs(page));

            NameData fresh = new NameData();
            Assert.True(fresh.ReadDefaults(new CyDialogDefaultsEventArgs(fresh, false)));
            Assert.Equal(data.Name, fresh.Name);
        }

        /// <summary>A stored fixed-length line type whose lengths are not whole millimetres: the user deletes one
        /// of its segments in the line type dialog, and the other segment stays.</summary>
        [Fact]
        public void DeletingASegmentOfAFixedLengthLineTypeKeepsTheOther()
        {
            LineProperties.LoadUserTypes();
            // 7.8125 mm dash, 3.90625 mm gap; then 3.90625 mm dash, 7.8125 mm gap
            LineData line = new LineData { FixedLength = true, UserFixedLinePattern = new[] { 0.0078125, 0.00390625, 0.00390625, 0.0078125 } };
            LineProperties.UserLines.Add(line);
            Exception failure = null;
            string[] left = null;
            try
            {
                using (UserPenTypeDialog dialog = new UserPenTypeDialog(LineProperties.UserLines.Count - 1, false))
                {
                    ListView segments = (ListView)dialog.Controls.Find("listViewSegments", true)[0];
                    Button delete = (Button)dialog.Controls.Find("btnDeleteSegment", true)[0];
                    dialog.Shown += (s, e) => dialog.BeginInvoke((Action)(() =>
                    {
                        try
                        {
                            segments.Items[1].Checked = true;
                            delete.PerformClick();
                            left = new string[segments.Items.Count];
                            for (int i = 0; i < left.Length; i++)
                                left[i] = segments.Items[i].SubItems[1].Text + " / " + segments.Items[i].SubItems[2].Text;
                        }
                        catch (Exception ex) { failure = ex; }
                        dialog.CancelButton.PerformClick();
                    }));
                    dialog.ShowDialog();
                }
            }
            finally
            {
                LineProperties.UserLines.Remove(line);
            }
            Assert.Null(failure);
            Assert.Equal(new[] { 7.8125.ToString() + " mm / " + 3.90625.ToString() + "mm" }, left);
        }
    }
}
