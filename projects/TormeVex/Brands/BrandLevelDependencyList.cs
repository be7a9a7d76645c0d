using System;
using System.Text;
using System.Xml;
using WeltaRia.WebCommon;


namespace TormeVex.Brands
{
    /// <summary>
    /// A list of brand dependencies that serializes to XML under a &lt;BrandLevelDependencies&gt;
    /// root, or to binary through the base list class.
    /// </summary>
    public class BrandLevelDependencyList : AWTSBinarySerializationList<BrandLevelDependency>
    {
        // Constructors
        public BrandLevelDependencyList() { }
        public BrandLevelDependencyList(int capacity) : base(capacity) { }
        public BrandLevelDependencyList(System.Collections.Generic.IEnumerable<BrandLevelDependency> collection) : base(collection) { }

        //PERSIST MEMBERS
        private const short m_iBinarySerializeVersion = 1;
        private const int SerializationVersion = 1;

        /// <summary>
        /// Tells the base list which element type it holds. This must stay BrandLevelDependency to
        /// match the generic argument.
        /// </summary>
        protected override System.Type ChildObjectType
        {
            get
            {
                return typeof(BrandLevelDependency);
            }
        }

        /// <summary>
        /// The version the base list writes and checks for the list as a whole, separate from each
        /// item's own version.
        /// </summary>
        protected override short BinarySerializeVersion
        {
            get { return m_iBinarySerializeVersion; }
        }

        /// <summary>
        /// Gets the Serialization of all Brand level Dependencies in this list.
        /// </summary>
        /// <returns>string of XML containing all Brand level dependencies</returns>
        public string GetSerialization()
        {
            StringBuilder sbXmlText = new StringBuilder();

            // Each item's XML is inserted with WriteRaw, so the writer copies that text unchanged
            // and nests it under the root without escaping it.
            XmlWriter xw = XmlWriter.Create(sbXmlText, XmlSettingHelper.GetSettings());

            //Create a Root Node
            xw.WriteStartElement("BrandLevelDependencies");

            //Go thru all dependencies
            foreach (BrandLevelDependency oBrand in this)
                xw.WriteRaw(oBrand.GetSerialization());

            xw.WriteEndElement();
            xw.Flush();
            xw.Close();

            return sbXmlText.ToString();
        }

        /// <summary>
        /// PopulatesList from XML containing all Dependencies.
        /// </summary>
        /// <param name="sXML"></param>
        public void LoadSerialization(string sXML)
        {
            XmlDocument oXmlDoc = new XmlDocument();

            oXmlDoc.LoadXml(sXML);

            // Each child of the root becomes one dependency. The list is not cleared first, so
            // loading twice adds the entries twice, and an empty root adds nothing.
            foreach (XmlNode oNode in oXmlDoc.DocumentElement.ChildNodes)
            {
                BrandLevelDependency oBrand = new BrandLevelDependency();

                oBrand.LoadSerialization(oNode);

                this.Add(oBrand);
            }
        }
    }
}
