using System;
using System.Xml;
using System.Xml.Linq;
using WeltaRia.WebCommon.Encryption.Asymmetric;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// The server's answer to KeyExchange, read from its XML: the outcome, the server's public key,
    /// the id of the exchanged keys and the server's UTC time.
    /// </summary>
    public class KeyExchangeOutputParams
    {
        public ReturnCodes ReturnCode { get; set; }

        public PublicKey ServerPublicKey { get; set; }

        public Guid KeyID { get; set; }

        public DateTime ServerTimestamp { get; set; }

        public KeyExchangeOutputParams(string serialization)
        {
            XElement root = XElement.Parse(serialization);
            ReturnCode = (ReturnCodes)Enum.Parse(typeof(ReturnCodes), (string)root.Element("ReturnCode"));
            ServerPublicKey = new PublicKey((string)root.Element("ServerPublicKey"));
            KeyID = (Guid)root.Element("KeyID");
            ServerTimestamp = XmlConvert.ToDateTime((string)root.Element("ServerTimestamp"), XmlDateTimeSerializationMode.Utc);
        }
    }
}
