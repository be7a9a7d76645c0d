/*
 * Keeps a script file name and its reference type and converts them to a compact binary form
 * through the inherited serializer. Static helpers also convert lists of them to and from a
 * scriptreferences XML list. The binary writer and reader handle the fields in the same order,
 * after a version number that the reader checks exactly.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using WeltaRia.WebCommon;

namespace TormeVex
{
    /// <summary>A script file a report uses, kept in the binary form or as a scriptreferences XML list.</summary>
    public class ScriptReference : AWTSBinarySerialization
    {
        /// <summary>
        /// The loader accepts only this exact number, so binary data written under any other
        /// version throws instead of being misread.
        /// </summary>
        private const short m_iBinarySerializeVersion = 1;

        public string FileName { get; set; }

        public ScriptReferenceType ScriptReferenceType { get; set; }

        /// <summary>&lt;scriptreferences&gt; with a &lt;scriptreference FileName=".." Type="n"/&gt; per reference.</summary>
        public static string GetSerializationList(List<ScriptReference> References)
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("scriptreferences");
            foreach (ScriptReference reference in References)
            {
                writer.WriteStartElement("scriptreference");
                writer.WriteAttributeString("FileName", reference.FileName);
                // The enum is stored as its integer value, so renaming enum members keeps saved
                // lists readable, but renumbering them does not.
                writer.WriteAttributeString("Type", ((int)reference.ScriptReferenceType).ToString());
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        /// <summary>Reads what GetSerializationList writes; empty text gives an empty list.</summary>
        public static List<ScriptReference> LoadSerializationList(string Serialization)
        {
            List<ScriptReference> references = new List<ScriptReference>();
            if (!string.IsNullOrEmpty(Serialization))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(Serialization);
                // Only direct child elements named scriptreference are read, and the root
                // element's own name is not checked. An element that lacks either attribute throws
                // a NullReferenceException, and a Type number outside the enum is cast without any
                // check.
                foreach (XmlNode node in doc.DocumentElement.SelectNodes("scriptreference"))
                {
                    references.Add(new ScriptReference
                    {
                        FileName = node.Attributes["FileName"].Value,
                        ScriptReferenceType = (ScriptReferenceType)int.Parse(node.Attributes["Type"].Value)
                    });
                }
            }
            return references;
        }

        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            // This write order (version, file name, type) is the order LoadBinarySerialization
            // reads back.
            writer.WriteOptimized(m_iBinarySerializeVersion);
            writer.Write(FileName);
            writer.WriteOptimized(Convert.ToInt32(ScriptReferenceType));
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }
            FileName = reader.ReadString();
            ScriptReferenceType = (ScriptReferenceType)reader.ReadOptimizedInt32();
            // When a parent object is reading its own fields through the same reader, the reader
            // stays open for the parent; only a standalone load closes it.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
    }
}
