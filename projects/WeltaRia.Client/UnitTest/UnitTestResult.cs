using System.Xml;

namespace WeltaRia
{
    /// <summary>
    /// One result of a unit test run, as WeltaRia.Client's UnitTestResultList holds them: it loads from its
    /// element and writes that element back (nothing shows its fields).
    /// </summary>
    public class UnitTestResult
    {
        private string m_sXml = "<UnitTestResult />";

        public string GetSerialization()
        {
            return m_sXml;
        }

        public void LoadSerialization(XmlNode node)
        {
            m_sXml = node.OuterXml;
        }
    }
}
