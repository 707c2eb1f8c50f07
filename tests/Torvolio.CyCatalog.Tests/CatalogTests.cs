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
            string root = Path.GetFullPath(GlobalConfig.CatalogPath);
            string chairs = Path.Combine(root, "Objects", "Chairs");
            string walls = Path.Combine(root, "AEC", "Walls");
            Directory.CreateDirectory(chairs);
            Directory.CreateDirectory(walls);

            using (var catalog = new Catalog())
            {
                catalog.RootDirectory = root;
                var list = catalog.Controls.OfType<CatalogListView>().Single();
                var aec = (StateButtonTool)catalog.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager.Tools["AECElements"];

                list.CurrentPath = chairs;
                aec.Checked = true;
                Assert.Equal(Path.Combine(root, "AEC"), Path.GetFullPath(list.CurrentPath));

                list.CurrentPath = walls;
                catalog.AECDirectory = "AEC";
                Assert.Equal(walls, Path.GetFullPath(list.CurrentPath));
            }
        }

        /// <summary>The panel as the main window makes, docks and points it (ApplyCatalogPaths), shown in a form:
        /// its list shows the object files of the catalog's objects folder.</summary>
        [Fact]
        public void ShownPanelListsTheObjectFilesOfTheCatalog()
        {
            GlobalConfig.ReadExeConfigFile(false);
            // as Main starts the scene manager: it registers the loader of object files
            Torvolio.CyVisu.Public.SceneManager.StartupInitialize();
            IOManager.UpdateSupportedFileTypes();
            string objects = Path.Combine(GlobalConfig.CatalogPath, "Objects");
            Directory.CreateDirectory(objects);
            File.WriteAllText(Path.Combine(objects, "Table.cyg"), "");
            File.WriteAllText(Path.Combine(objects, "Chair.cyg"), "");

            using (var form = new Form())
            using (var catalog = new Catalog())
            {
                ((ISupportInitialize)catalog).BeginInit();
                catalog.Dock = DockStyle.Fill;
                form.Controls.Add(catalog);
                ((ISupportInitialize)catalog).EndInit();
                form.Show();
                catalog.UpdateCategoryMenus(false);
                catalog.RootDirectory = GlobalConfig.CatalogPath;
                catalog.ObjectsDirectory = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
                System.Windows.Forms.Application.DoEvents();

                var list = catalog.Controls.OfType<CatalogListView>().Single();
                Assert.True(list.Visible);
                var files = list.Items.Cast<CatalogListViewItem>().Where(item => !item.IsDir && !item.IsDirUp);
                Assert.Equal(new[] { "Chair.cyg", "Table.cyg" }, files.Select(item => Path.GetFileName(item.FileName)));
            }
        }
    }
}
