/*
 * Holds culture descriptions (an LCID, whether it is a parent, and an optional parent ID) and
 * serializes them two ways. The XML form has the list wrap each culture's own XML under a
 * FENMEROCultureList root; the list's LoadSerialization builds one culture per child node of that
 * root, and each culture parses its fields from its node. The binary form is versioned and goes
 * through SerializationWriter and SerializationReader. The binary write and read methods must keep
 * the same field order and the same version number.
 */
using System;
using System.Collections.Concurrent;
using System.Text;
using System.Xml;
using System.Globalization;
using System.IO;

namespace WeltaRia.WebCommon
{
    public class FENMEROCultureList : AWTSWebServicesCommonBinarySerializationList<FENMEROCulture>
    {
        /// <summary>
        /// Reports version 1 to the base class from the constant below.
        /// </summary>
        protected override Int16 BinarySerializeVersion
        {
            get { return (m_iBinarySerializeVersion); }
        }

        // Used for type safety checking at runtime...
        protected override Type ChildObjectType
        {
            get { return (typeof(FENMEROCulture)); }
        }

        private const Int16 m_iBinarySerializeVersion = 1;

        public String GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.OmitXmlDeclaration = true;
            XmlWriter XmlWriter = XmlWriter.Create(sb, settings);

            // Root Element
            XmlWriter.WriteStartElement("FENMEROCultureList");

            foreach (FENMEROCulture culture in this)
            {
                // Send this out as raw, so that the "new line" stuff works
                XmlWriter.WriteRaw(culture.GetSerialization());
            }

            // Close root element
            XmlWriter.WriteEndElement();

            // Flush the XML
            XmlWriter.Flush();
            XmlWriter.Close();

            // Return our serialization string
            return (sb.ToString());
        }

        public void LoadSerialization(String sXML)
        {
            // Create our XMLDOM-compliant document from the XML,
            // then load the cultures
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(sXML);

            // Every child node is treated as a culture, including whitespace or comment nodes, so
            // the input is expected to contain only FENMEROCulture elements.
            foreach (Object x in xmlDoc.DocumentElement.ChildNodes)
            {
                // The cast and the culture parser both expect each child to be an element with an
                // LCID child.
                FENMEROCulture culture = new FENMEROCulture((XmlNode)x);
                this.Add(culture);
            }
        }
    }

    public class FENMEROCulture : AWTSWebServicesCommonBinarySerialization
    {
        // Binary serialize version
        private const Int16 m_iBinarySerializeVersion = 1;

        #region Constructor(s)
        public FENMEROCulture()
        {
        }

        public FENMEROCulture(XmlNode node)
        {
            this.LoadSerialization(node);
        }

        public FENMEROCulture(int lcid, bool isParent, int? parentId)
        {
            LCID = lcid;
            IsParent = isParent;
            ParentId = parentId;
        }
        #endregion

        public int LCID { get; private set; }

        public bool IsParent { get; private set; }

        public int? ParentId { get; private set; }

        /// <summary>
        /// Numbers use the invariant culture and default values are omitted: with LCID 7, IsParent
        /// false and ParentId 3 the output holds only the LCID and ParentId elements.
        /// </summary>
        public String GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.OmitXmlDeclaration = true;
            XmlWriter XmlWriter = XmlWriter.Create(sb, settings);
            IFormatProvider data = CultureInfo.InvariantCulture;
            // Root Element
            XmlWriter.WriteStartElement("FENMEROCulture");

            // LCID 
            XmlWriter.WriteStartElement("LCID");
            XmlWriter.WriteString(LCID.ToString(data));
            XmlWriter.WriteEndElement();

            // IsParent
            if (IsParent)
            {
                XmlWriter.WriteStartElement("IsParent");
                // IsParent is written as 1, which LoadSerialization turns back into true through
                // Convert.ToBoolean.
                XmlWriter.WriteString(Convert.ToInt32(IsParent).ToString(data));
                XmlWriter.WriteEndElement();
            }

            // ParentID
            if (ParentId != null)
            {
                XmlWriter.WriteStartElement("ParentId");
                XmlWriter.WriteString(ParentId.Value.ToString(data));
                XmlWriter.WriteEndElement();
            }

            // Close root element
            XmlWriter.WriteEndElement();

            // Flush the XML
            XmlWriter.Flush();
            XmlWriter.Close();

            // Return our serialization string
            return (sb.ToString());
        }

        public void LoadSerialization(String serialization)
        {
            // Create our XMLDOM-compliant document from the XML
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(serialization);

            // Load the fields from the root element
            LoadSerialization(xmlDoc.DocumentElement);
        }

        public void LoadSerialization(XmlNode Root)
        {
            // Expects an LCID child; text that is not an integer leaves LCID unchanged.
            XmlNode n = Root.SelectSingleNode("LCID");
            int tempInt;
            if (int.TryParse(n.InnerText, out tempInt))
                LCID = tempInt;

            // A missing IsParent or ParentId element leaves the current value, which on a new
            // instance is false or null, matching what GetSerialization omits; any nonzero integer
            // reads as true.
            n = Root.SelectSingleNode("IsParent");
            if (n != null)
                if (int.TryParse(n.InnerText, out tempInt))
                    IsParent = Convert.ToBoolean(tempInt);

            n = Root.SelectSingleNode("ParentId");
            if (n != null)
                if (int.TryParse(n.InnerText, out tempInt))
                    ParentId = tempInt;
        }

        #region Binary Serialization
        /// <summary>
        /// Writes the version, LCID and IsParent, then a presence flag followed by the ParentId
        /// value only when one exists; LoadBinarySerialization reads in exactly this order.
        /// </summary>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            // Store our version
            writer.WriteOptimized(m_iBinarySerializeVersion);
            writer.WriteOptimized(LCID);
            writer.Write(IsParent);

            if (ParentId.HasValue)
            {
                writer.Write(true);
                writer.WriteOptimized(ParentId.Value);
            }
            else
            {
                writer.Write(false);
            }

            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            // Load the version
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
                throw new Exception(SerializationReader.GetVersionMismatchMessage());

            LCID = reader.ReadOptimizedInt32();
            IsParent = reader.ReadBoolean();
            bool parentIdExists = reader.ReadBoolean();
            // When the flag is false ParentId keeps its current value.
            if (parentIdExists)
            {
                ParentId = reader.ReadOptimizedInt32();
            }

            // The reader is closed only for a top-level call; when called from a parent it is left
            // open for the caller.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
        #endregion
    }
}
