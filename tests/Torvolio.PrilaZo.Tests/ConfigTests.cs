using System;
using System.IO;
using Torvolio.PrilaZo.Configuration;
using Xunit;

namespace Torvolio.PrilaZo.Tests
{
    public class ConfigTests : IDisposable
    {
        private readonly string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".ini");

        public ConfigTests()
        {
            File.WriteAllText(path, "<?xml version=\"1.0\" encoding=\"utf-8\"?><ConfigurationFile><Configuration ItemName=\"Editor\" /></ConfigurationFile>");
        }

        public void Dispose()
        {
            File.Delete(path);
            File.Delete(Path.ChangeExtension(path, CyConfig.DefaultBackupExtension));
        }

        [Fact]
        public void CategoryPathsAreCreatedFoundAndPersisted()
        {
            CyConfig config = new CyConfig(path);
            Assert.Null(config.Categories["Program\\Fonts"]);

            CyConfigCategory fonts = config.Categories["Program\\Fonts", true];
            fonts.SetValue("Size", 12.5);
            fonts.SetValue("Name", "Arial");

            Assert.Same(fonts, config.FindCategory("Editor\\Program\\Fonts"));
            Assert.Same(fonts, config.Categories["Program"].Categories["FONTS"]);
            Assert.Equal("Editor\\Program\\Fonts", fonts.FullPath);
            Assert.True(config.PersistChanges());

            CyConfig reread = new CyConfig(path);
            CyConfigCategory readFonts = reread.FindCategory("Program\\Fonts");
            Assert.Equal(12.5, readFonts.GetValue("Size", 0.0));
            Assert.Equal("Arial", readFonts.GetValue("Name", string.Empty));
            Assert.Equal(3, readFonts.GetValue("Missing", 3));
        }
    }
}
