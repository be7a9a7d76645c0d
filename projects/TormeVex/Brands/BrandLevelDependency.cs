using System;
using System.Xml;
using WeltaRia.WebCommon;
using System.Text;

namespace TormeVex.Brands
{
    /// <summary>
    /// Brand Level Dependency Type
    /// </summary>
    public class BrandLevelDependency : AWTSBinarySerialization
    {
        //PERSIST MEMBERS
        private const short m_iBinarySerializeVersion = 1;
        private const int SerializationVersion = 1;

        /// <summary>
        /// Constructor
        /// </summary>
        public BrandLevelDependency()
        {
            // Both IDs start at zero, so a new dependency that is never set still serializes as
            // two elements holding 0.
            this.ReferencingBrandID = 0;
            this.ReferencedBrandID = 0;
        }

        #region Properties
        /// <summary>
        /// Brand ID of the referencing brand
        /// </summary>
        public int ReferencingBrandID { get; set; }

        /// <summary>
        /// Brand ID of the referenced brand
        /// </summary>
        public int ReferencedBrandID { get; set; }
        #endregion

        /// <summary>
        /// Method used to return the Serialization of a BrandLevelDependency object as a string
        /// </summary>
        /// <returns></returns>
        public string GetSerialization()
        {
            // The writer fills this builder, and its text is read only after the writer is closed
            // below.
            StringBuilder sbXmlText = new StringBuilder();

            // The writer's output options come from XmlSettingHelper, so both this object and
            // BrandLevelDependencyList produce text in the same shape.
            XmlWriter xw = XmlWriter.Create(sbXmlText, XmlSettingHelper.GetSettings());

            // Create a root node
            xw.WriteStartElement("BrandLevelDependency");

            // Write the referencing brandID
            xw.WriteStartElement("ReferencingBrandID");
            xw.WriteString(this.ReferencingBrandID.ToString());
            xw.WriteEndElement();

            // Write the referenced brandID
            xw.WriteStartElement("ReferencedBrandID");
            xw.WriteString(this.ReferencedBrandID.ToString());
            xw.WriteEndElement();

            xw.WriteEndElement();
            xw.Flush();
            // Close must come before sbXmlText.ToString(), because output the writer still holds
            // would be missing from the returned string.
            xw.Close();

            return sbXmlText.ToString();
        }

        /// <summary>
        /// Loads a Brand level dependency from a string of XML
        /// </summary>
        /// <param name="sSerialization"></param>
        public void LoadSerialization(string sSerialization)
        {
            XmlDocument oDoc = new XmlDocument();

            // LoadXml throws XmlException on malformed or empty text, and nothing here catches it.
            oDoc.LoadXml(sSerialization);

            // DocumentElement is the <BrandLevelDependency> root, so the child element names below
            // are looked up relative to it.
            this.LoadSerialization(oDoc.DocumentElement);
        }

        /// <summary>
        /// Loads a Brand Level Dependency from an XML node
        /// </summary>
        /// <param name="oNode">The node containing the data</param>
        public void LoadSerialization(System.Xml.XmlNode oNode)
        {
            int iIDBuffer;

            // SelectSingleNode returns null when the element is missing, and reading InnerText
            // then throws. Text that does not parse as an int, such as "abc" or "", loads as 0
            // because TryParse sets its out value to 0 on failure.
            int.TryParse(oNode.SelectSingleNode("ReferencingBrandID").InnerText, out iIDBuffer);
            this.ReferencingBrandID = iIDBuffer;

            // The same buffer can be reused because TryParse always overwrites its out value, so
            // nothing carries over from the first ID.
            int.TryParse(oNode.SelectSingleNode("ReferencedBrandID").InnerText, out iIDBuffer);
            this.ReferencedBrandID = iIDBuffer;
        }

        /// <summary>
        /// Used for serializing this type into binary.
        /// This method is called by the AWTSBinarySerialization base class when the GetBinarySerialization method is called.
        /// </summary>
        /// <param name="writer">The binary writer writing to the binary stream</param>
        /// <param name="CalledFromParent">Whether this method is being called by the parent class or not</param>
        /// <returns>A <see cref="System.Byte"/> array containing the serialization of this class</returns>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            //Version of this object's saved properties (as serialized into binary)
            writer.WriteOptimized(m_iBinarySerializeVersion);

            // The write order is the version, then the referencing ID, then the referenced ID.
            // LoadBinarySerialization reads in this exact order, so any change here must be
            // matched there and needs a new m_iBinarySerializeVersion.
            writer.WriteOptimized(this.ReferencingBrandID);
            writer.WriteOptimized(this.ReferencedBrandID);

            // CalledFromParent is passed on unchanged, so this object writes into the stream it
            // was given whether it stands alone or sits inside a list.
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        /// <summary>
        /// Used for deserializing this type from binary.  Just like the serialization process, this
        /// is to be the inverse of the serialization process.  It is crucial that the deserialization
        /// process makes the class exactly as it was when it was serialized.
        /// This method is called from the AWTSBinarySerialization base class when the LoadBinarySerialization method is called.
        /// </summary>
        /// <param name="reader">A SerializationReader that allows this method to read binary data as it is an inflated data state</param>
        /// <param name="CalledFromParent">Whether this method is being called by the parent class or not</param>
        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            //Check the version of the serialized data against this class's version
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
                throw new Exception(SerializationReader.GetVersionMismatchMessage());

            // These reads must match the order used in GetBinarySerialization: referencing ID
            // first, then referenced ID.
            this.ReferencingBrandID = reader.ReadOptimizedInt32();
            this.ReferencedBrandID = reader.ReadOptimizedInt32();

            // The reader is closed only when this object was loaded on its own. When the list
            // loads it, the reader stays open so the next item can be read.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
    }  // End BrandLevelDependency class
}  // End namespace
