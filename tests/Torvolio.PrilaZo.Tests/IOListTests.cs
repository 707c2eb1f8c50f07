using System;
using System.Linq;
using Torvolio.PrilaZo.IO;
using Xunit;

namespace Torvolio.PrilaZo.Tests
{
    public class IOListTests
    {
        /// <summary>A path list sorts its entries by their paths, ignoring case.</summary>
        [Fact]
        public void APathListSortsItsEntriesByTheirPaths()
        {
            PathList paths = new PathList();
            paths.AddPath("Textures");
            paths.AddPath("materials");
            paths.AddPath("Objects");
            paths.Sort();
            Assert.Equal(new[] { "materials", "Objects", "Textures" }, paths.Cast<PathListItem>().Select(p => p.Path));
        }

        /// <summary>A unique writer or path list refuses a range that holds the same item twice, as it refuses one already
        /// in the list, and stays unchanged.</summary>
        [Fact]
        public void AUniqueWriterOrPathListRefusesARangeThatHoldsAnItemTwice()
        {
            IWriter writer = new Torvolio.PrilaZo.IO.TextWriter();
            WriterList writers = new WriterList();
            writers.IsUnique = true;
            Assert.Throws<NotSupportedException>(() => writers.AddRange(new IWriter[] { writer, writer }));
            Assert.Equal(0, writers.Count);

            PathListItem path = new PathListItem("Objects", null);
            PathList paths = new PathList();
            paths.IsUnique = true;
            Assert.Throws<NotSupportedException>(() => paths.AddRange(new[] { path, path }));
            Assert.Equal(0, paths.Count);
        }
    }
}
