/*
 * Runs the category and producer handlers over the Database folder next to the test assembly.
 * Category tests set the application culture before building the handler and check which captions
 * appear in it. Producer tests take the single producer, walk down to its category and products
 * with and without a filter, and run the text and category search over all producers.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using Torvolio.CyCatalog.ProducerCatalog;
using Torvolio.CyGUI.Controls.CatalogTreeView;
using Xunit;

namespace Torvolio.CyCatalog.Tests
{
    /// <summary>
    /// The producer database shipped in 019_TorvolioCyCatalog/src/Database: its category file and one producer
    /// with a category of two products.
    /// </summary>
    public class ProducerDatabaseTests
    {
        /// <summary>
        /// Resolved from the base directory, so it follows the test output folder and not the
        /// working directory.
        /// </summary>
        private static readonly string Database = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database");

        /// <summary>
        /// One category carries an en-US caption and none an fr-FR one, so the count is one or zero
        /// on both levels.
        /// </summary>
        [Theory]
        [InlineData("en-US", 1)]
        [InlineData("fr-FR", 0)]
        public void CategoriesWithACaptionInTheCurrentCultureAreListed(string culture, int count)
        {
            // the culture the handler reads (under Mono kept apart from the thread's culture)
            System.Windows.Forms.Application.CurrentCulture = new CultureInfo(culture);
            // Built only after the culture is set, so every call below runs under that culture.
            var handler = new PCCategoriesHandler(Database);

            var firstLevel = handler.GetVicaboFirstLevelCategoriesUnFiltered().Cast<PCCategoryInformation>().ToList();
            // "100" is the first-level category checked below; these are its sub categories.
            var subLevel = handler.GetAllVicaboSubCategoriesUnfiltered("100").Cast<PCCategoryInformation>().ToList();

            Assert.Equal(count, firstLevel.Count);
            Assert.Equal(count, subLevel.Count);
            // With fr-FR both lists are empty, so the element checks are skipped.
            if (count > 0)
            {
                // The tuple compares ID, caption and item type in one assert.
                Assert.Equal(("100", "Furniture", CategoryItemType.TopLevel), (firstLevel[0].CategoryID, firstLevel[0].CategoryDescription, firstLevel[0].ItemType));
                Assert.Equal(("110", "Cupboards", CategoryItemType.Sublevel), (subLevel[0].CategoryID, subLevel[0].CategoryDescription, subLevel[0].ItemType));
            }
        }

        [Fact]
        public void AFirstLevelCategoryIsDescribedByItsCaptionInTheCurrentCulture()
        {
            // The same category "100" is now expected with its German caption.
            System.Windows.Forms.Application.CurrentCulture = new CultureInfo("de-DE");
            var handler = new PCCategoriesHandler(Database);

            var firstLevel = Assert.Single(handler.GetVicaboFirstLevelCategoriesUnFiltered().Cast<PCCategoryInformation>());

            Assert.Equal(("100", "M\u00f6bel"), (firstLevel.CategoryID, firstLevel.CategoryDescription));
        }

        [Fact]
        public void ProducerCategoryListsItsTwoProductsSorted()
        {
            var handler = new ProducerCatalogHandler(Database);
            // Assert.Single returns the only producer and fails if the database holds none or
            // more.
            var producer = Assert.Single(handler.GetProducerAscending().Cast<CatalogTreeNodeProducerInfo>());
            // A Producer filter with empty ID and empty text.
            var filter = new ProducerCatalogFilterProduct("", "", CatalogFilterEnum.Producer, false);

            var category = Assert.Single(handler.GetItemsForProducer(producer, filter).Cast<CatalogTreeNodeCategory>());
            var products = handler.GetItemsForCategory(category, filter).Cast<CatalogTreeNodeProduct>().ToList();

            Assert.Equal("ExampleProducer", producer.PreviewDescription);
            Assert.Equal("Cupboards", category.PreviewDescription);
            // Shelf comes before Wardrobe: the products are listed sorted.
            Assert.Equal(new[] { "Shelf", "Wardrobe" }, products.Select(p => p.PreviewDescription));
            // Built from the producer's root and the stored relative path, so it holds wherever
            // the database is copied.
            Assert.Equal(Path.Combine(producer.RootDirectory, "media\\wardrobe.cyg"), products[1].AssemblyDrawingPath);
        }

        /// <summary>Without a filter a producer lists its category and the category its products.</summary>
        [Fact]
        public void WithoutAFilterTheProducerAndItsCategoryListTheirItems()
        {
            var handler = new ProducerCatalogHandler(Database);
            var producer = Assert.Single(handler.GetProducerAscending().Cast<CatalogTreeNodeProducerInfo>());

            // A null filter gives the same category and products as the Producer filter in the
            // test above.
            var category = Assert.Single(handler.GetItemsForProducer(producer, null).Cast<CatalogTreeNodeCategory>());
            var products = handler.GetItemsForCategory(category, null).Cast<CatalogTreeNodeProduct>();

            Assert.Equal("Cupboards", category.PreviewDescription);
            Assert.Equal(new[] { "Shelf", "Wardrobe" }, products.Select(p => p.PreviewDescription));
        }

        /// <summary>
        /// "WARD" and "shel" both match, so text search ignores case; "11" finds nothing although
        /// it is the start of "110", so the ID must match whole.
        /// </summary>
        [Theory]
        [InlineData(CatalogFilterEnum.Textphrase, "", "WARD", new[] { "Wardrobe" })]
        [InlineData(CatalogFilterEnum.Category, "110", "", new[] { "Cupboards", "Wardrobe", "Shelf" })]
        [InlineData(CatalogFilterEnum.Category, "110", "shel", new[] { "Shelf" })]
        [InlineData(CatalogFilterEnum.Category, "11", "", new string[0])]
        public void SearchFindsProductsByNameAndCategory(CatalogFilterEnum type, string id, string text, string[] hits)
        {
            var handler = new ProducerCatalogHandler(Database);
            // ProducerList hands the search every producer to go through.
            var filter = new ProducerCatalogFilterProduct(id, text, type, false) { ProducerList = handler.GetProducerAscending() };

            var result = handler.GetHitListForTextSearch(filter, false);

            // Takes the texts of the second level of the hit tree, the children of each top node,
            // flattened in order.
            var found = result.Nodes.Cast<System.Windows.Forms.TreeNode>().SelectMany(p => p.Nodes.Cast<System.Windows.Forms.TreeNode>()).Select(n => n.Text);
            // Assert.Equal on sequences compares order as well as content.
            Assert.Equal(hits, found);
        }
    }
}
