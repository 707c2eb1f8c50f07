/*
 * Tests CyConfig category paths and value persistence against a temporary file. Each test instance
 * writes a fresh XML file whose root category is "Editor". The tests create categories by
 * backslash-separated paths, set values, persist them and read them back through a new CyConfig.
 * Dispose deletes the file and its backup.
 */
using System;
using System.Drawing;
using System.IO;
using Torvolio.PrilaZo.Configuration;
using Xunit;

namespace Torvolio.PrilaZo.Tests
{
    public class ConfigTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so each test gets its own file name, a GUID
        /// in "N" form with no hyphens.
        /// </summary>
        private readonly string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".ini");

        public ConfigTests()
        {
            // The seeded root category "Editor" is why full paths below start with "Editor\\".
            File.WriteAllText(path, "<?xml version=\"1.0\" encoding=\"utf-8\"?><ConfigurationFile><Configuration ItemName=\"Editor\" /></ConfigurationFile>");
        }

        public void Dispose()
        {
            File.Delete(path);
            // Also removes the backup copy named with CyConfig's backup extension, since
            // File.Delete does not throw when a file is missing.
            File.Delete(Path.ChangeExtension(path, CyConfig.DefaultBackupExtension));
        }

        [Fact]
        public void CategoryPathsAreCreatedFoundAndPersisted()
        {
            CyConfig config = new CyConfig(path);
            // Without the create flag, the indexer returns null for a path that does not exist
            // yet.
            Assert.Null(config.Categories["Program\\Fonts"]);

            // With true, the indexer creates "Program" and "Fonts" as needed.
            CyConfigCategory fonts = config.Categories["Program\\Fonts", true];
            fonts.SetValue("Size", 12.5);
            fonts.SetValue("Name", "Arial");

            // FindCategory accepts the path with the root name included, and the test at 172 uses
            // it without the root name.
            Assert.Same(fonts, config.FindCategory("Editor\\Program\\Fonts"));
            // "FONTS" finds "Fonts", so child lookup by name ignores case.
            Assert.Same(fonts, config.Categories["Program"].Categories["FONTS"]);
            Assert.Equal("Editor\\Program\\Fonts", fonts.FullPath);
            Assert.True(config.PersistChanges());

            CyConfig reread = new CyConfig(path);
            CyConfigCategory readFonts = reread.FindCategory("Program\\Fonts");
            Assert.Equal(12.5, readFonts.GetValue("Size", 0.0));
            Assert.Equal("Arial", readFonts.GetValue("Name", string.Empty));
            // A key that was never set returns the supplied default, 3.
            Assert.Equal(3, readFonts.GetValue("Missing", 3));
        }

        [Fact]
        public void PointRectangleAndEmptyArrayOptionsReadBackAsSaved()
        {
            CyConfig config = new CyConfig(path);
            CyConfigCategory view = config.Categories["View", true];
            view.SetValue("Origin", new PointF(1.5f, -2f));
            view.SetValue("Frame", new RectangleF(0.5f, 1f, 20f, 10.25f));
            view.SetValue("Distances", new double[0]);
            view.SetValue("Scale", 50);
            Assert.True(config.PersistChanges());

            CyConfigCategory read = new CyConfig(path).FindCategory("View");
            Assert.NotNull(read);
            // Empty defaults make the asserts fail if the stored values are not read back.
            Assert.Equal(new PointF(1.5f, -2f), read.GetValue("Origin", PointF.Empty));
            Assert.Equal(new RectangleF(0.5f, 1f, 20f, 10.25f), read.GetValue("Frame", RectangleF.Empty));
            // Assert.Empty requires a non-null result, so the empty array comes back as an array
            // and not as the null default.
            Assert.Empty(read.GetValue<double[]>("Distances", null));
            Assert.Equal(50, read.GetValue("Scale", 0));
        }
    }
}
