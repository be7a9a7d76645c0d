namespace WeltaRia.WebCommon.Encryption.Asymmetric
{
    /// <summary>
    /// An RSA key pair with its private part, in the XML form of RSA.ToXmlString(true).
    /// </summary>
    public class PrivateKey
    {
        public string Xml { get; private set; }

        public PrivateKey(string xml)
        {
            Xml = xml;
        }
    }
}
