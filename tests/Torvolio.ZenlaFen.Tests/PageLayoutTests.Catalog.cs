using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Torvolio.CyCatalog;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        static readonly Func<Control>[] Catalog =
        {
            // the catalog's info dialogs, as a double click on an item of its list opens them
            () => new InfoObject(Shipped("Objects", "Box.cyg"), "Box", (List<CatalogListViewItem>)null),
            () => new InfoGroup(Shipped("ObjectGroups", "Square.cyo"), "Square", (List<CatalogListViewItem>)null),
            () => new InfoRailing(Shipped("Objects", "Box.cyg"), "Box", (List<CatalogListViewItem>)null),
            () => new InfoFences(Shipped("Objects", "Box.cyg"), "Box", (List<CatalogListViewItem>)null),
            () => new InfoSymbol(Shipped("Graphics2D", "Square.cys"), "Square", (List<CatalogListViewItem>)null),
            () => new InfoTexture(Shipped("Textures", "Bricks.jpg"), "Bricks", ImageData.ReadImageData(Shipped("Textures", "Bricks.jpg"), true), null,
                (IProductDetails)typeof(InfoTexture).Assembly.GetType("Torvolio.CyCatalog.ProducerCatalogHandler").GetMethod("GetImageData")
                    .Invoke(null, new object[] { Path.GetDirectoryName(Shipped("Textures", "Bricks.jpg")) })),
            // its search dialogs, from its toolbar
            () => new ProducerSearchForm(),
            () => new ProductSearchForm(),
            // the dialogs of its context menu: an item's data, snap points, the folder's properties
            () => new ChunkEditDialog(Shipped("Objects", "Box.cyg")),
            () => new ChunkEditDialogGroups(Shipped("ObjectGroups", "Square.cyo")),
            () => new SymbolChunkEditDialog(Shipped("Graphics2D", "Square.cys")),
            () => new LogicalSymbolNameDialog(),
            () => new Torvolio.CyCatalog.ChunkData.InfoChunkPage(),
            () => new SnapEditDialog(Shipped("Objects", "Box.cyg")),
            () => new EditFolderDialog { Folder = Path.GetDirectoryName(Shipped("Objects", "Box.cyg")) },
            // the pages of a story's, a room area's and an internal cladding's properties, the project's addresses,
            // a view's building elements and the explorer's copy of a foil (the room area's page builds its controls
            // when the dialog shows it)
            () => new Torvolio.CaltaRa.Model.StoryPropertiesPage(),
            () => new Torvolio.CaltaRa.Model.RoomAreaPropertiesPage(false),
            () => new Torvolio.CaltaRa.Elements.InternalCladding.InternalCladdingPropertiesPage(),
            () => new Torvolio.CaltaRa.ProjectAdressDataPage(),
            () => new Torvolio.CaltaRa.ViewAECPropertiesPage(),
            () => new Torvolio.DalbeNia.FoilTransfer.FoilTransferSettingsPage(),
            // a story's insert and transfer choices, an opening's choice when its wall changed, a casement's
            // filling and type (the construction page's drop-downs)
            () => new Torvolio.CaltaRa.Model.InsertStoryDialog(true),
            () => new Torvolio.CaltaRa.Model.StoryTransferPropertiesPage(),
            () => new Torvolio.CaltaRa.Elements.Openings.RemoveOrMoveOpeningsDialog(),
            () => new Torvolio.CaltaRa.Controls.OpeningConstruction.CasementFillingControl(),
            () => new Torvolio.CaltaRa.Controls.OpeningConstruction.CasementTypeControl(),
        };

        /// <summary>A file of the shipped catalog.</summary>
        static string Shipped(string category, string name)
        {
            return Path.Combine(GlobalConfig.CatalogPath, category, "Basics", name);
        }
    }
}
