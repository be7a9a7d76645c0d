using System;
using System.IO;
using BaseCampService;
using Xunit;

namespace BaseCampCommon.Tests
{
    public class AutoFindTests
    {
        /// <summary>
        /// The installs an AutoFind found are merged into ClientConfig.config.enc as MainService.ProcessFoundInstalls
        /// does after a search: a new one is added under its folder's name; after a full search that does not find
        /// it again it is marked removed, and it comes back when found once more.
        /// </summary>
        [Fact]
        public void FoundInstallsAreAddedAndAFullSearchMarksTheMissingOnesRemoved()
        {
            string sAppPath = Path.Combine(Path.GetTempPath(), "BaseCampCommonTest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(sAppPath, "Client1"));
            File.WriteAllText(Path.Combine(sAppPath, "Client1", "ParadigmPlus.exe"), string.Empty);
            File.WriteAllText(Path.Combine(sAppPath, "Client1", "FENMERO_App.ver"), "3.5.3027.100");
            string sFound = sAppPath + "\\Client1\\ParadigmPlus.exe";
            string sConfig = Path.Combine(sAppPath, "ClientConfig.config.enc");
            ClientConfigList oList = new ClientConfigList();

            Assert.True(MainService.ProcessFoundInstalls(new[] { sFound }, sAppPath, false));
            oList.LoadFromConfig(sConfig);
            Assert.Equal(new[] { "Client1" }, oList.ConvertAll(r => r.ClientName).ToArray());
            Assert.Equal(sFound, oList[0].Location);
            Assert.False(oList[0].IsRemoved);

            Assert.False(MainService.ProcessFoundInstalls(new[] { sFound }, sAppPath, true));
            Assert.True(MainService.ProcessFoundInstalls(new string[0], sAppPath, true));
            oList.LoadFromConfig(sConfig);
            Assert.True(oList[0].IsRemoved);

            Assert.True(MainService.ProcessFoundInstalls(new[] { sFound }, sAppPath, false));
            oList.LoadFromConfig(sConfig);
            Assert.False(oList[0].IsRemoved);
            Directory.Delete(sAppPath, true);
        }
    }
}
