using System.Xml;

namespace TormeVex
{
    /// <summary>The one set of XmlWriter settings the serializers share.</summary>
    public static class XmlSettingHelper
    {
        /// <summary>No XML declaration, so one object's text can be written raw into another's.</summary>
        public static XmlWriterSettings GetSettings()
        {
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.OmitXmlDeclaration = true;
            return settings;
        }
    }
}
