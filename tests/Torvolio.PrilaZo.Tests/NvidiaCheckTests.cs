using Torvolio.PrilaZo.Configuration;
using Xunit;

namespace Torvolio.PrilaZo.Tests
{
    public class NvidiaCheckTests
    {
        /// <summary>
        /// The start's configuration (GlobalConfig.Initialize, as the program's Main runs it) looks for an NVIDIA
        /// display adapter through WMI and notes in the user's configuration that it looked, once it could.
        /// </summary>
        [Fact]
        public void TheStartLooksForAnNvidiaAdapterOnce()
        {
            GlobalConfig.Initialize();

            CyConfigCategory check = GlobalConfig.UserConfig.Categories["NVidiaChecked", false];
            Assert.NotNull(check);
            Assert.True(check.GetValue<bool>("Checked", false));
        }
    }
}
