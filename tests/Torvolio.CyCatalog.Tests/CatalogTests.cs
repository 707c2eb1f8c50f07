/*
 * Checks, on a catalog control rooted at the configured catalog folder, that switching to the AEC
 * category opens that category's folder. It also checks that setting the AEC directory afterwards
 * leaves the list on the folder last visited in that category. Both folders are created first, so
 * every path the list is given exists.
 */
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Xunit;

namespace Torvolio.CyCatalog.Tests
{
    /// <summary>
    /// The catalog control remembers the folder last visited in each category and shows it again.
    /// </summary>
    public class CatalogTests
    {
        [Fact]
        public void EachCategoryReopensTheFolderLastVisitedInIt()
        {
            GlobalConfig.ReadExeConfigFile(false);
            // Made absolute because the asserts below compare it with the list's path, which is
            // also passed through Path.GetFullPath.
            string root = Path.GetFullPath(GlobalConfig.CatalogPath);
            string chairs = Path.Combine(root, "Objects", "Chairs");
            string walls = Path.Combine(root, "AEC", "Walls");
            // CreateDirectory does nothing for a folder that already exists, so repeated runs
            // reuse the same tree.
            Directory.CreateDirectory(chairs);
            Directory.CreateDirectory(walls);

            using (var catalog = new Catalog())
            {
                catalog.RootDirectory = root;
                var list = catalog.Controls.OfType<CatalogListView>().Single();
                var aec = (StateButtonTool)catalog.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager.Tools["AECElements"];

                list.CurrentPath = chairs;
                // The chairs folder was visited outside the AEC category, so checking this tool
                // moves the list to the AEC folder under the root.
                aec.Checked = true;
                Assert.Equal(Path.Combine(root, "AEC"), Path.GetFullPath(list.CurrentPath));

                list.CurrentPath = walls;
                // The list was last in walls within the AEC category, so this assignment must not
                // move it.
                catalog.AECDirectory = "AEC";
                Assert.Equal(walls, Path.GetFullPath(list.CurrentPath));
            }
        }
    }
}
