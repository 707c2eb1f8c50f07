/*
 * Drives the dialogs with NameData and NamePage and checks what reaches the data objects, the
 * selected page or the stored defaults. The Shown handlers post their steps with BeginInvoke so
 * that those steps run inside the modal loop, and ShowDialog returns only once they have set a
 * result.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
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
                // Posted rather than run in Shown, so the edit and the click happen while the
                // modal loop runs, and the click's result ends ShowDialog.
                dialog.Shown += (s, e) => dialog.BeginInvoke((Action)(() =>
                {
                    // The selected page is the one made for first, as the check that shown is
                    // "old" confirms; second's page is never touched.
                    NamePage page = (NamePage)dialog.PageContainer.SelectedPageNode.DialogPage;
                    shown = page.Box.Text;
                    page.Box.Text = "new";
                    (ok ? dialog.AcceptButton : dialog.CancelButton).PerformClick();
                }));
                DialogResult result = dialog.ShowDialog(new ArrayList { first, second });
                Assert.Equal(ok ? DialogResult.OK : DialogResult.Cancel, result);
            }
            Assert.Equal("old", shown);
            // Only OK copies the edit back: true gives "new", false leaves "old", and second keeps
            // "other" in both cases.
            Assert.Equal(expected, first.Name);
            Assert.Equal("other", second.Name);
        }

        /// <summary>An object that gives the dialog no data: OK closes the dialog.</summary>
        [Fact]
        public void OkWithoutDataClosesTheDialog()
        {
            using (CyDialog dialog = new CyDialog())
            {
                dialog.Shown += (s, e) => dialog.BeginInvoke((Action)(() => dialog.DialogResult = DialogResult.OK));
                Assert.Equal(DialogResult.OK, dialog.ShowDialog(null, new NoDataObject()));
            }
        }

        private class NoDataObject : CyDialogObject { }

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
                // A is selected before the handler is attached, so only the switch to B can be
                // cancelled: with cancel false B is selected, with cancel true A stays.
                pages.SelectedPageNode = pages.PageNodes[0];
                pages.PageActivating += (s, e) => e.Cancel = cancel;
                pages.SelectedPageNode = pages.PageNodes[1];
                Assert.Equal(expected, pages.SelectedPageNode.Text);
            }
        }

        [Fact]
        public void DefaultButtonStoresThePageValuesAsDefaults()
        {
            // The Guid gives a value no earlier run can have stored, so the last check cannot pass
            // on an old default.
            NameData data = new NameData { Name = "stored " + Guid.NewGuid() };
            NamePage page = new NamePage();
            page.SetDataReference(data);
            // kept in memory: the user's configuration file is not written
            GlobalConfig.UserConfig.SuppressPersistence = true;
            page.OnApplyDefaults(new CyDialogDefaultsEventArgs(page));

            NameData fresh = new NameData();
            // ReadDefaults returns false when it gets no config category, so true means a stored
            // value was there to read.
            Assert.True(fresh.ReadDefaults(new CyDialogDefaultsEventArgs(fresh, false)));
            Assert.Equal(data.Name, fresh.Name);
        }
    }
}
