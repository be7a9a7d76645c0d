using System;
using System.Collections;
using System.Xml;

namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib
    {
        /// <summary>
        /// Reads the plain autoloader.config of configFileDirectory and sets the update server
        /// (RemoteServer1 + AutoloaderService) and the configurator from it.
        /// </summary>
        private void ParseConfigFile(string configFileDirectory)
        {
            XmlTextReader reader = new XmlTextReader(configFileDirectory + AutoloaderConfig);
            reader.WhitespaceHandling = WhitespaceHandling.None;
            XmlDocument autoloaderConfigFile = new XmlDocument();
            try
            {
                autoloaderConfigFile.Load(reader);
            }
            finally
            {
                reader.Close();
            }
            ApplyConfig(autoloaderConfigFile);
        }

        /// <summary>
        /// Reads autoloader.config.enc, with the addresses of autoloaderIP.config put in.
        /// </summary>
        private void ParseEncryptedConfigFile(string configFileDirectory)
        {
            Encryption dec = new Encryption();
            XmlDocument autoloaderConfigFile = new XmlDocument();
            autoloaderConfigFile.LoadXml(dec.DecryptAndUpdateIP(configFileDirectory + AutoloaderEncryptedConfig, configFileDirectory + AutoloaderIPConfig));
            ApplyConfig(autoloaderConfigFile);
        }

        private void ApplyConfig(XmlDocument autoloaderConfigFile)
        {
            ProcessTree(autoloaderConfigFile.DocumentElement);
            UpdateServer = RemoteServer1 + AutoloaderService;
            ConfiguratorID = new Guid(CONFIGURATOR_ID);
        }

        /// <summary>
        /// Gets the configurators the user may use from the update server, eight values each:
        /// id, name, version id, version, working path, PK version and two secondary names.
        /// </summary>
        private bool GetServerConfigurators(ArrayList alServerConfigurators, Guid UserID)
        {
            if (!IsSessionIdValid())
                return false;

            string[] ars = null;
            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            AutoloaderReturnCode eReturn = (AutoloaderReturnCode)autoloaderServices.GetServerConfigurators(ref ars, UserID);
            if (eReturn != AutoloaderReturnCode.Success || ars == null)
            {
                oLogUtil.PostMessage("Failed to get the configurators from server " + UpdateServer, "AutoloaderLib.GetServerConfigurators");
                return false;
            }

            for (int i = 0; i < ars.Length / 8; i++)
            {
                ConfiguratorStruct oCS = new ConfiguratorStruct();
                oCS.ConfiguratorID = new Guid(ars[i * 8]);
                oCS.ConfiguratorName = ars[i * 8 + 1];
                oCS.ConfiguratorVersionID = new Guid(ars[i * 8 + 2]);
                oCS.ConfiguratorNewVersion = Int32.Parse(ars[i * 8 + 3]);
                oCS.WorkingPath = ars[i * 8 + 4];
                oCS.PKNewVersion = Int32.Parse(ars[i * 8 + 5]);
                alServerConfigurators.Add(oCS);
            }
            return true;
        }
    }
}
