/*
 * Holds a view row: its values by column position and a tag. CloneMe copies each value and the tag
 * through their own CloneMe. GenerateXml writes the row for reports by pairing a column list with
 * the values by index. GetSerialization and LoadSerialization round-trip the values and the tag,
 * and the tag's class is chosen by its element name.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using TormeVex;

namespace ZALDETIA.View
{
    /// <summary>A row of a view: one value per column and the tag of what the row shows.</summary>
    public class ViewItem : IViewItem
    {
        public ViewItem()
        {
            Fields = new ViewValueCollection();
        }

        public IViewTag Tag { get; set; }

        public ViewValueCollection Fields { get; set; }

        public IViewItem CloneMe()
        {
            // A null tag stays null.
            ViewItem clone = new ViewItem { Tag = Tag == null ? null : Tag.CloneMe() };
            foreach (IViewValue value in Fields)
                clone.Fields.Add(value.CloneMe());
            return clone;
        }

        public string GenerateXml(List<ViewField> fields)
        {
            return GenerateXml(fields, false);
        }

        /// <summary>
        /// One "Item" element holding a child per column, named after the column's backend name (or
        /// its display name when ViewTagUseColumnName), with characters an XML name can't hold
        /// replaced by "_"; then the row's tag.
        /// </summary>
        public string GenerateXml(List<ViewField> fields, bool ViewTagUseColumnName)
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("Item");
            // Columns and values pair by index and stop at the shorter list, so surplus columns or
            // values are left out.
            for (int i = 0; i < fields.Count && i < Fields.Count; i++)
            {
                string name = ViewTagUseColumnName ? fields[i].Name : fields[i].BackendName;
                writer.WriteElementString(XmlName(name), Fields[i].Value ?? string.Empty);
            }
            // WriteRaw inserts the tag's XML as given, unchecked by the writer.
            if (Tag != null)
                writer.WriteRaw(Tag.GetSerialization());
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        private static string XmlName(string name)
        {
            // An empty name becomes "Field". Other characters map to "_", so "Qty Ordered" becomes
            // "Qty_Ordered", and "A B" and "A/B" both become the same "A_B".
            name = Regex.Replace(string.IsNullOrEmpty(name) ? "Field" : name, @"[^A-Za-z0-9_.-]", "_");
            // A name must start with a letter or "_": "2nd Op" becomes "_2nd_Op".
            return char.IsLetter(name[0]) || name[0] == '_' ? name : "_" + name;
        }

        public string GetSerialization()
        {
            // Built by concatenation. Each value's serialization is inserted as it returns it.
            StringBuilder sb = new StringBuilder("<viewitem>");
            sb.Append("<values>");
            foreach (IViewValue value in Fields)
                sb.Append(value.GetSerialization());
            sb.Append("</values>");
            if (Tag != null)
                sb.Append("<tag>").Append(Tag.GetSerialization()).Append("</tag>");
            sb.Append("</viewitem>");
            return sb.ToString();
        }

        /// <summary>Reads a "viewitem" element; the tag's element names its class.</summary>
        public void LoadSerialization(XmlNode node)
        {
            // Replaces the values rather than appending. Tag keeps its old value when the node has
            // no tag.
            Fields = new ViewValueCollection();
            foreach (XmlNode valueNode in node.SelectNodes("values/value"))
            {
                ViewValue value = new ViewValue();
                value.LoadSerialization(valueNode);
                Fields.Add(value);
            }
            XmlNode tagNode = node.SelectSingleNode("tag");
            if (tagNode != null && tagNode.FirstChild != null)
            {
                // Assembly.GetType needs the namespace-qualified class name. An unknown name falls
                // back to ViewTag, and the class needs a parameterless constructor.
                Type tagType = typeof(ViewItem).Assembly.GetType(tagNode.FirstChild.Name) ?? typeof(ViewTag);
                IViewTag tag = (IViewTag)Activator.CreateInstance(tagType);
                tag.LoadSerialization(tagNode.FirstChild);
                Tag = tag;
            }
        }
    }
}
