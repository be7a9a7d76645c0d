using System.Globalization;
using System.IO;
using System.Xml;
using TormeVex.Security;

namespace TormeVex.ConfiguratorAndEditor
{
    /// <summary>Helpers the configurator and the editor share.</summary>
    public static partial class ConfiguratorUtilities
    {
        /// <summary>
        /// The configurator's settings for the current UI culture: the encrypted
        /// configurator.&lt;culture&gt;.config.enc files of the folder (configurator.fr-CA.config.enc,
        /// configurator.fr-CA2.config.enc...) merged in order, or null where the folder has none.
        /// </summary>
        public static XmlDocument GetLocalizedConfiguration(DirectoryInfo directory)
        {
            System.Collections.Generic.List<FileInfo> files = Encryption.GetOrderedConfigFiles(
                directory.GetFiles("*.config.enc"), "configurator." + CultureInfo.CurrentUICulture.Name, ".config.enc");
            if (files.Count == 0)
                return null;
            XmlDocument document = new XmlDocument();
            document.LoadXml(new Encryption().Decrypt(files));
            return document;
        }
    }
}
