/*
 * Models a named float value with a Guid ID and carries it as three XML child elements or as a
 * versioned binary record. WriteSerializedProperties writes only the child elements, so the caller
 * supplies the enclosing element. LoadSerialization expects that enclosing node. The binary pair
 * writes and reads the version, then name, value and ID, in that order.
 */
using System;
using System.Globalization;
using System.Xml;
using WeltaRia.WebCommon;

namespace TormeVex.NameValue
{
    /// <summary>A named float value with an ID, kept as XML elements or in the binary form.</summary>
    [Serializable]
    public class clsNamefValue : AWTSBinarySerialization
    {
        private const short m_iBinarySerializeVersion = 1;

        /// <summary>
        /// Starts with an empty name, 0 and Guid.Empty.
        /// </summary>
        public clsNamefValue() : this(string.Empty, 0, Guid.Empty) { }

        public clsNamefValue(string Name, float Value, Guid ID)
        {
            this.Name = Name;
            this.Value = Value;
            this.ID = ID;
        }

        public string Name { get; set; }

        public float Value { get; set; }

        public Guid ID { get; set; }

        /// <summary>Writes name, value and id elements, each with a Value attribute.</summary>
        protected void WriteSerializedProperties(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("name");
            myXmlTextWriter.WriteAttributeString("Value", Name);
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("value");
            // Invariant culture keeps the dot: 1.5 is written as "1.5" whatever the machine's
            // culture.
            myXmlTextWriter.WriteAttributeString("Value", Value.ToString(CultureInfo.InvariantCulture));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("id");
            // Guid.ToString gives the hyphenated 36-character form that new Guid parses on load.
            myXmlTextWriter.WriteAttributeString("Value", ID.ToString());
            myXmlTextWriter.WriteEndElement();
        }

        /// <summary>Reads what WriteSerializedProperties writes; a missing element keeps the current value.</summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            // The path is relative to rootNode, so it finds the name child of the node passed in.
            XmlNode node = rootNode.SelectSingleNode("name/@Value");
            if (node != null)
            {
                Name = node.Value;
            }
            node = rootNode.SelectSingleNode("value/@Value");
            if (node != null)
            {
                // Malformed text makes float.Parse throw, leaving Name already set.
                Value = float.Parse(node.Value, CultureInfo.InvariantCulture);
            }
            node = rootNode.SelectSingleNode("id/@Value");
            if (node != null)
            {
                // An unparseable ID makes the Guid constructor throw.
                ID = new Guid(node.Value);
            }
        }

        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            writer.WriteOptimized(m_iBinarySerializeVersion);
            writer.Write(Name);
            writer.Write(Value);
            writer.Write(ID);
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            // Any version other than 1 throws before any field is read.
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }
            Name = reader.ReadString();
            Value = reader.ReadSingle();
            ID = reader.ReadGuid();
            // The reader is closed only when this item is read on its own, not inside a parent's
            // record.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
    }
}
