/*
 * Declares enums for producer catalog filtering and category item levels. Text phrase is 0 in
 * CatalogFilter but 1 in CatalogFilterEnum, so their values are not interchangeable.
 */
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCatalog.ChunkData;
using System.Windows.Forms;

namespace Torvolio.CyCatalog.ProducerCatalog
{
    public enum CatalogFilter
    {
        Textphrase = 0,
        MaxPrice = 1,
        MinPrice = 2
    }

    public enum CatalogFilterEnum
    {
        None = 0,
        Textphrase = 1,
        Category = 2,
        Producer = 3,
        Product = 4
    }

    /// <summary>
    /// This enum is internal, so only code in this assembly can use it.
    /// </summary>
    internal enum CategoryItemType
    {
        Default = 0,
        TopLevel = 1,
        Sublevel = 2
    }
}
