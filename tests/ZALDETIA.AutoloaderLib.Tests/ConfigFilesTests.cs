using System;
using System.IO;
using Xunit;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class ConfigFilesTests : IDisposable
    {
        private readonly string m_sRoot = Path.Combine(Path.GetTempPath(), "configfiles_" + Guid.NewGuid().ToString("N"));

        public ConfigFilesTests()
        {
            Directory.CreateDirectory(m_sRoot);
        }

        public void Dispose()
        {
            Directory.Delete(m_sRoot, true);
        }

        /// <summary>
        /// The encrypted config is read with every IP file merged over it in order: an AutoloaderIP
        /// setting that the BaseCampAutoloaderIP override does not repeat still holds.
        /// </summary>
        [Fact]
        public void ParseConfigFile_MergesTheIPFileAndItsBaseCampOverrideOverTheEncryptedConfig()
        {
            new Encryption().Encrypt("<autoloader><servers RemoteServer1=\"http://old\" AutoloaderService=\"/Old.asmx\" SecureService=\"/SecureServices.asmx\" /></autoloader>",
                Path.Combine(m_sRoot, "autoloader.config.enc"));
            File.WriteAllText(Path.Combine(m_sRoot, "autoloaderIP.config"),
                "<autoloader><servers RemoteServer1=\"http://127.0.0.1:9\" AutoloaderService=\"/AutoloaderServices.asmx\" /></autoloader>");
            File.WriteAllText(Path.Combine(m_sRoot, "BaseCampAutoloaderIP.config"), "<autoloader><servers AutoloaderService=\"/BaseCamp.asmx\" /></autoloader>");
            AutoloaderLib lib = new AutoloaderLib(m_sRoot);
            bool newConfigFile = false;

            lib.ParseConfigFile(m_sRoot, ref newConfigFile);

            Assert.True(newConfigFile);
            Assert.Equal("http://127.0.0.1:9/BaseCamp.asmx", lib.PickBestServerForPK(null));
        }
    }
}
