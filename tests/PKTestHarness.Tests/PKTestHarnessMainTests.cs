using WeltaRia.PKTestHarness;
using Xunit;

namespace PKTestHarness.Tests
{
    /// <summary>The PK Test Harness as its program starts it: 272's PKTestHarnessMain.Main through the PK tools' start.</summary>
    public class PKTestHarnessMainTests
    {
        [Fact]
        public void MainOutsideAClientFolderOnlySaysSo()
        {
            Assert.Equal("This program must be run from the client folder.", MessageBoxCloser.Run(() => PKTestHarnessMain.Main(new[] { "demo", "secret" })));
        }
    }
}
