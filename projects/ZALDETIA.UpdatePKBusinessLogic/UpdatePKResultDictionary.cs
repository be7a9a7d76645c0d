/*
 * Stores UpdatePKResult objects keyed by Guid and converts the whole collection to a binary stream
 * or an XML string and back. Both formats write the entries in dictionary enumeration order and
 * hand each value to the result's own serializer. Each load method must therefore read exactly
 * what the matching write method produced. Loading adds to the entries already present rather than
 * replacing them.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.Xml;
using WeltaRia.WebCommon;
using TormeVex;
using System.Web;

namespace ZALDETIA.UpdatePKBusinessLogic
{
    public class UpdatePKResultDictionary : Dictionary<Guid, UpdatePKResult>, IWTSBinarySerialization
    {
        #region ***** Serialize / Deserialize *****

        public byte[] GetBinarySerialization(SerializationWriter Writer, bool CalledFromParent)
        {
            // The binary layout is an Int32 count followed, for each entry, by the Guid key and
            // then the result's own serialized fields; LoadBinarySerialization reads them back in
            // the same order.
            Writer.Write(this.Count);
            foreach (var c in this)
            {
                Writer.Write(c.Key);
                c.Value.GetBinarySerialization(Writer);
            };
            return SerializationWriter.ReturnData(Writer, CalledFromParent);
        }

        public byte[] GetBinarySerialization(SerializationWriter Writer)
        {
            return GetBinarySerialization(Writer, true);
        }

        /// <summary>
        /// This is the standalone entry point: it creates its own writer and passes false for
        /// CalledFromParent, while the overloads that receive a writer pass true.
        /// </summary>
        public byte[] GetBinarySerialization()
        {
            SerializationWriter aWriter = new SerializationWriter();
            return GetBinarySerialization(aWriter, false);
        }

        public void LoadBinarySerialization(SerializationReader Reader, bool CalledFromParent)
        {
            int Count = Reader.ReadInt32();
            for (int i = 0; i < Count; i++)
            {
                Guid Key = Reader.ReadGuid();
                UpdatePKResult aResult = new UpdatePKResult();
                aResult.LoadBinarySerialization(Reader);
                // Dictionary.Add throws ArgumentException if the key is already present, including
                // keys left over from an earlier load.
                this.Add(Key, aResult);
            };
        }

        public void LoadBinarySerialization(SerializationReader Reader)
        {
            LoadBinarySerialization(Reader, true);
        }

        public void LoadBinarySerialization(byte[] data)
        {
            LoadBinarySerialization(new SerializationReader(data), false);
        }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();

            using (XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings()))
            {
                writer.WriteStartElement("UpdatePKResultDictionary");
                foreach (var c in this)
                {
                    writer.WriteStartElement("UpdatePKResult");
                    writer.WriteAttributeString("Guid", c.Key.ToString());
                    // WriteRaw inserts the result's XML unescaped as the element's content, and
                    // LoadSerialization later recovers it through InnerXml.
                    writer.WriteRaw(c.Value.GetSerialization());
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            return sb.ToString();
        }

        public void LoadSerialization(string xml)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            UpdatePKResult aResult;
            Guid Key;
            foreach (XmlNode a in doc.DocumentElement.ChildNodes)
            {
                switch (a.NodeType)
                {
                    // Only elements named UpdatePKResult are loaded; text, comments, whitespace
                    // and other elements are skipped.
                    case XmlNodeType.Element:
                        switch (a.Name)
                        {
                            case "UpdatePKResult":
                                // new Guid(string) throws FormatException when the attribute text
                                // is not a valid Guid.
                                Key = new Guid(a.Attributes["Guid"].Value);
                                aResult = new UpdatePKResult();
                                aResult.LoadSerialization(a.InnerXml);
                                this.Add(Key, aResult);
                                break;
                        }
                        break;
                }
            }
        }

        #endregion ***** Serialize / Deserialize *****
    }
}
