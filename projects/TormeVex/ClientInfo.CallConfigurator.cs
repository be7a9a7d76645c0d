using System.Text;
using System.Xml;

namespace TormeVex
{
    public partial class ClientInfo
    {
        /// <summary>The shipping address the configurator prices with (the client's own or the quote's).</summary>
        public ClientShippingInfo ShippingInfo { get; set; }

        public string ContactName { get; set; }

        public string ContactID { get; set; }

        /// <summary>What GetSerialization(XmlWriter) writes, as text.</summary>
        public string GetSerialization()
        {
            StringBuilder xml = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(xml, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                GetSerialization(writer);
            }
            return xml.ToString();
        }
    }
}
