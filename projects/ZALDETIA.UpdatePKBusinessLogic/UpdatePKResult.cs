using WeltaRia.WebCommon;

namespace ZALDETIA.UpdatePKBusinessLogic
{
    /// <summary>
    /// The outcome of updating one line item's product knowledge, as the configurator reports it:
    /// its XML, kept whole so that it is stored and read back unchanged, as XML (well-formed by
    /// itself, or empty) or as binary data.
    /// </summary>
    public class UpdatePKResult
    {
        private string m_sResultXml = string.Empty;

        public void GetBinarySerialization(SerializationWriter Writer)
        {
            Writer.WriteOptimized(m_sResultXml);
        }

        public void LoadBinarySerialization(SerializationReader Reader)
        {
            m_sResultXml = Reader.ReadOptimizedString();
        }

        public string GetSerialization()
        {
            return m_sResultXml;
        }

        public void LoadSerialization(string xml)
        {
            m_sResultXml = xml;
        }
    }
}
