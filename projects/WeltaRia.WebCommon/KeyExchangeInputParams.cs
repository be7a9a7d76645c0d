using System.Xml.Linq;
using WeltaRia.WebCommon.Encryption.Asymmetric;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// What the client sends to KeyExchange: its public key, as XML.
    /// </summary>
    public class KeyExchangeInputParams
    {
        public PublicKey ClientPublicKey { get; set; }

        public string GetSerialization()
        {
            return new XElement("KeyExchangeInputParams",
                new XElement("ClientPublicKey", ClientPublicKey.Xml)).ToString();
        }
    }
}
