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

        /// <summary>
        /// A config that opens with an XML declaration gets the IP file's value in place, and a
        /// comment in the IP file is passed over.
        /// </summary>
        [Fact]
        public void DecryptAndUpdateIP_SetsTheIPFilesValueInAConfigWithADeclaration()
        {
            string sConfig = Path.Combine(m_sRoot, "scheduler.config.enc");
            new Encryption().Encrypt("<?xml version=\"1.0\"?>\r\n<scheduler>\r\n<config ServerIP=\"old\" />\r\n</scheduler>", sConfig);
            File.WriteAllText(Path.Combine(m_sRoot, "schedulerIP.config"), "<scheduler><!-- this site --><config ServerIP=\"127.0.0.1\" /></scheduler>");

            System.Xml.XmlDocument document = new System.Xml.XmlDocument();
            document.LoadXml(new Encryption().DecryptAndUpdateIP(sConfig, Path.Combine(m_sRoot, "schedulerIP.config")));

            Assert.Equal("127.0.0.1", document.DocumentElement["config"].GetAttribute("ServerIP"));
        }

        /// <summary>
        /// The log goes to the file the config's LogFileName names, whatever attribute comes first,
        /// and an empty log left there does not stop logging.
        /// </summary>
        [Fact]
        public void LogUtility_WritesToTheConfigsLogFileName_EvenWhenThatLogIsEmpty()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "autoloader.config"), "<autoloader><servers RemoteServer1=\"http://127.0.0.1:9\" LogFileName=\"client.log\" /></autoloader>");
            File.WriteAllText(Path.Combine(m_sRoot, "client.log"), string.Empty);

            new LogUtility(m_sRoot).PostMessage("started", "test");

            Assert.Contains("started (test)", File.ReadAllText(Path.Combine(m_sRoot, "client.log")));
        }
    }
}
