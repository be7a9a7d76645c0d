namespace WeltaRia.WebCommon.Encryption.Asymmetric
{
    /// <summary>
    /// An RSA public key, in the XML form of RSA.ToXmlString(false).
    /// </summary>
    public class PublicKey
    {
        public string Xml { get; private set; }

        public PublicKey(string xml)
        {
            Xml = xml;
        }
    }
}
