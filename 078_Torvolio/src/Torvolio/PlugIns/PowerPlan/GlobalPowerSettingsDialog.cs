/*
 * Lets the user pick a catalog symbol file and a 3D object file for each power item type. The
 * constructor first sets each selector's category from its designer tag. It then binds each
 * selector pair to the matching entry of PowerPlan.PowerItemList, replacing the tag with that item
 * and showing the item's stored paths as absolute paths. The FileChanged handlers read the item
 * back from the tag and store the chosen file relative to the registry's default paths, which
 * changes the shared list entries at once.
 */
namespace Torvolio.PlugIns.PowerPlan
{
    #region Using

    using System.Windows.Forms;
    using Torvolio.CyGUI.Controls;
    using Torvolio.PrilaZo.IO;

    #endregion

    public partial class GlobalPowerSettingsDialog : Torvolio.CyGUI.Base.CyBaseDialog
    {
        #region Constructor

        public GlobalPowerSettingsDialog()
        {
            this.InitializeComponent();

            // This must run before the item loop, because AssignItem overwrites the "Symbol" tag
            // with the item and the category could no longer be told apart afterwards.
            foreach (Control control in this.grpRepresentation.Controls)
            {
                var selector = control as CatalogFileSelector;
                if (selector != null)
                {
                    selector.Category = selector.Tag?.ToString() == "Symbol"
                        ? CatalogCategoryType.Symbol
                        : CatalogCategoryType.Object;
                }
            }

            // The ifs are separate rather than chained. An item whose name matches none of them
            // leaves no pair bound, and a repeated name rebinds the pair to the later item.
            foreach (PowerItemInfo item in PowerPlan.PowerItemList)
            {
                if (item.Name == PowerSymbolType.Socket1.ToString())
                {
                    AssignItem(item, this.ctlSymbolSocketCommen, this.ctlObjectSocketCommon);
                }
                if (item.Name == PowerSymbolType.Socket2.ToString())
                {
                    AssignItem(item, this.ctlSymbolSocket2, this.ctlObjectSocket2);
                }
                if (item.Name == PowerSymbolType.Socket3.ToString())
                {
                    AssignItem(item, this.ctlSymbolSocket3, this.ctlObjectSocket3);
                }
                if (item.Name == PowerSymbolType.SocketCookingHood.ToString())
                {
                    AssignItem(item, this.ctlSymbolCookingHoodSocket, this.ctlObjectCookingHoodSocket);
                }
                if (item.Name == PowerSymbolType.SocketFan.ToString())
                {
                    AssignItem(item, this.ctlSymbolFanSocket, this.ctlObjectFanSocket);
                }
                if (item.Name == PowerSymbolType.Boiler.ToString())
                {
                    AssignItem(item, this.ctlSymbolLuk, this.ctlObjectLuk);
                }
                if (item.Name == PowerSymbolType.Radiator.ToString())
                {
                    AssignItem(item, this.ctlSymbolRuk, this.ctlObjectRuk);
                }
                if (item.Name == PowerSymbolType.Switch.ToString())
                {
                    AssignItem(item, this.ctlSymbolSwitch, this.ctlObjectSwitch);
                }
                if (item.Name == PowerSymbolType.Switch2.ToString())
                {
                    AssignItem(item, this.ctlSymbolSwitch2, this.ctlObjectSwitch2);
                }
                if (item.Name == PowerSymbolType.Switch3.ToString())
                {
                    AssignItem(item, this.ctlSymbolSwitch3, this.ctlObjectSwitch3);
                }
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Paths stored in the item are resolved against each file type's default paths: the symbol
        /// through the Symbol entry and the model through Object3D.
        /// </summary>
        private static void AssignItem(PowerItemInfo item, CatalogFileSelector symbolSelector, CatalogFileSelector objectSelector)
        {
            symbolSelector.File = IOManager.IORegistry[CyFileType.Symbol].DefaultPaths.GetAbsolutePath(item.File);
            objectSelector.File = IOManager.IORegistry[CyFileType.Object3D].DefaultPaths.GetAbsolutePath(item.Object3D);
            // Both selectors share one item through Tag, which is how each handler finds the entry
            // to update.
            symbolSelector.Tag = item;
            objectSelector.Tag = item;
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// A selector never bound by AssignItem still holds the "Symbol" string or no tag, so the
        /// cast yields null and the choice is dropped.
        /// </summary>
        private void ctlSymbolSelector_FileChanged(object sender, FileChangedEventArgs e)
        {
            var selector = sender as CatalogFileSelector;
            if (selector != null)
            {
                var item = selector.Tag as PowerItemInfo;
                if (item != null)
                {
                    // Reverses AssignItem by turning the absolute file name back into a path
                    // relative to the Symbol default paths, written straight into the shared list
                    // entry.
                    item.File = IOManager.IORegistry[CyFileType.Symbol].DefaultPaths.GetRelativePath(e.FileName);
                }
            }
        }

        private void ctlObjectSelector_FileChanged(object sender, FileChangedEventArgs e)
        {
            var selector = sender as CatalogFileSelector;
            if (selector != null)
            {
                var item = selector.Tag as PowerItemInfo;
                if (item != null)
                {
                    // Does the same round trip for the 3D object path, using the Object3D default
                    // paths.
                    item.Object3D = IOManager.IORegistry[CyFileType.Object3D].DefaultPaths.GetRelativePath(e.FileName);
                }
            }
        }

        #endregion
    }
}
