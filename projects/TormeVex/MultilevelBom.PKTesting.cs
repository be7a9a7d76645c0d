/*
 * Writes a bill, its child bills and its parts as an indented XML fragment, reads such a fragment
 * back into a bill, and orders bills for PK testing. GetSerialization drives the recursive Write,
 * which emits the bill's fields and instructions, then each child from the list's own items, then
 * its parts. LoadSerialization parses the text, and Read fills the current instance in the same
 * element order, recursing into children. Numbers are written and parsed with the invariant
 * culture, so the text does not change with the machine's locale. CompareTo sorts by the position
 * properties first and by the serialized text last.
 */
using System;
using System.Globalization;
using System.Text;
using System.Xml;

namespace TormeVex
{
    /// <summary>
    /// A multi-level bill as its stored XML (multilevelbom: name, bomassemblytype as its number, value, specialorder,
    /// rush, description, instructions (name, value, type as its number), child multilevelboms, parts), the place it was loaded from, and
    /// the order PK testing sorts bills in before it compares them.
    /// </summary>
    public partial class MultilevelBom : IComparable
    {
        /// <summary>
        /// Not written to the XML; CompareTo sorts on it after the line item index, so within one
        /// line item Common (0) bills come before Window (1) bills.
        /// </summary>
        public MultilevelBomLevelTypes BomLevel { get; set; }

        /// <summary>The 1-based position of the bill's line item.</summary>
        public int MullWindowGroupIndex { get; set; }

        /// <summary>The 1-based position of the bill's window in its line item.</summary>
        public int WindowIndex { get; set; }

        public string GetSerialization()
        {
            StringBuilder serialization = new StringBuilder();
            // Fragment conformance drops the document-level checks, and Indent puts each element
            // on its own line.
            using (XmlWriter writer = XmlWriter.Create(serialization, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment, Indent = true }))
            {
                Write(writer);
            }
            // The trailing newline is part of the text CompareTo compares, but both sides carry
            // it, so it never decides an order.
            return serialization.ToString() + Environment.NewLine;
        }

        /// <summary>
        /// Only name, assembly type, value, special order, rush, description, instructions,
        /// children and parts are written; properties such as ReferenceID or PartNumber stay out of
        /// the text and so out of CompareTo's last step.
        /// </summary>
        private void Write(XmlWriter writer)
        {
            writer.WriteStartElement("multilevelbom");
            // A null text is written as an empty element, so a null Name reads back as an empty
            // string.
            writer.WriteElementString("name", Name ?? "");
            // The enum goes out as its number, e.g. "2", which Read's Enum.TryParse accepts as
            // numeric text.
            writer.WriteElementString("bomassemblytype", ((int)BomAssemblyType).ToString(CultureInfo.InvariantCulture));
            writer.WriteElementString("value", Value.ToString(CultureInfo.InvariantCulture));
            // bool.ToString gives "True" or "False"; Read compares the text with "true" ignoring
            // case.
            writer.WriteElementString("specialorder", SpecialOrder.ToString());
            writer.WriteElementString("rush", Rush.ToString());
            writer.WriteElementString("description", Description ?? "");
            WriteInstructions(writer, Instructions);
            writer.WriteStartElement("multilevelboms");
            // Each item is cast to MultilevelBom, so an item of any other type throws
            // InvalidCastException here.
            foreach (object child in this)
            {
                ((MultilevelBom)child).Write(writer);
            }
            writer.WriteEndElement();
            // Parts follow the children, so a bill's own parts come after the whole subtree of its
            // child bills in the text.
            writer.WriteStartElement("parts");
            foreach (MultilevelBomPart part in Parts)
            {
                writer.WriteStartElement("part");
                writer.WriteElementString("id", part.ID ?? "");
                writer.WriteElementString("value", part.Value.ToString(CultureInfo.InvariantCulture));
                writer.WriteElementString("specialorder", part.SpecialOrder.ToString());
                writer.WriteElementString("description", part.Description ?? "");
                WriteInstructions(writer, part.Instructions);
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.WriteEndElement();
        }

        private static void WriteInstructions(XmlWriter writer, MultilevelBomInstructionList instructions)
        {
            writer.WriteStartElement("instructions");
            foreach (MultilevelBomInstruction instruction in instructions)
            {
                writer.WriteStartElement("instruction");
                writer.WriteElementString("name", instruction.Name ?? "");
                // The value is written as invariant text, e.g. 1.625 as "1.625", and it reads back
                // as that string, not as a double.
                writer.WriteElementString("value", Convert.ToString(instruction.Value, CultureInfo.InvariantCulture) ?? "");
                writer.WriteElementString("type", ((int)instruction.InstructionType).ToString(CultureInfo.InvariantCulture));
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }

        /// <summary>Reads the bill from its multilevelbom element's XML.</summary>
        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            // LoadXml throws XmlException on text that is not well-formed; the root element is
            // read as the bill.
            doc.LoadXml(serialization);
            Read(doc.DocumentElement);
        }

        private void Read(XmlNode node)
        {
            // Text returns null only for a missing element; an empty element gives "".
            Name = Text(node, "name");
            BomAssemblyTypes assemblyType;
            // A missing or unparsable element leaves BomAssemblyType unchanged; any integer text
            // parses, even one that no member names.
            if (Enum.TryParse(Text(node, "bomassemblytype"), true, out assemblyType))
                BomAssemblyType = assemblyType;
            double value;
            // Value keeps what it held before (1 from the constructor) when the element is missing
            // or not a number.
            if (double.TryParse(Text(node, "value"), NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                Value = value;
            // Anything but "true" in any case, including a missing element, gives false.
            SpecialOrder = string.Equals(Text(node, "specialorder"), "true", StringComparison.OrdinalIgnoreCase);
            Rush = string.Equals(Text(node, "rush"), "true", StringComparison.OrdinalIgnoreCase);
            Description = Text(node, "description");
            // Read never clears Instructions, Parts or the child items, so loading into a bill
            // that already holds some appends to them.
            ReadInstructions(node, Instructions);
            XmlNode children = node.SelectSingleNode("multilevelboms");
            if (children != null)
            {
                foreach (XmlNode childNode in children.SelectNodes("multilevelbom"))
                {
                    MultilevelBom child = new MultilevelBom();
                    child.Read(childNode);
                    Add(child);
                }
            }
            XmlNode parts = node.SelectSingleNode("parts");
            if (parts != null)
            {
                // Every child node of parts is read as a part, whatever its name; one without an
                // id element gives a part whose ID is null and whose Value stays 1.
                foreach (XmlNode partNode in parts.ChildNodes)
                {
                    MultilevelBomPart part = new MultilevelBomPart(Text(partNode, "id"));
                    if (double.TryParse(Text(partNode, "value"), NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                        part.Value = value;
                    part.SpecialOrder = string.Equals(Text(partNode, "specialorder"), "true", StringComparison.OrdinalIgnoreCase);
                    part.Description = Text(partNode, "description");
                    ReadInstructions(partNode, part.Instructions);
                    Parts.Add(part);
                }
            }
        }

        private static void ReadInstructions(XmlNode node, MultilevelBomInstructionList instructions)
        {
            XmlNode instructionsNode = node.SelectSingleNode("instructions");
            if (instructionsNode != null)
            {
                foreach (XmlNode instruction in instructionsNode.ChildNodes)
                {
                    InstructionTypes type;
                    // When the text does not parse, type is left at the enum's zero value.
                    Enum.TryParse(Text(instruction, "type"), out type);
                    instructions.Add(new MultilevelBomInstruction(Text(instruction, "name"), Text(instruction, "value"), type));
                }
            }
        }

        /// <summary>
        /// Returns the text of the first child element of that name, or null when there is none.
        /// </summary>
        private static string Text(XmlNode node, string name)
        {
            XmlNode child = node.SelectSingleNode(name);
            return child == null ? null : child.InnerText;
        }

        /// <summary>Orders bills by line item, level, window and then content, so that two lists of the same bills sort alike.</summary>
        public int CompareTo(object obj)
        {
            // A null obj throws NullReferenceException on the next line; an object of another type
            // throws InvalidCastException here.
            MultilevelBom other = (MultilevelBom)obj;
            // Example: any bill of line item 1 sorts before any bill of line item 2. Within line
            // item 1, Common bills precede Window bills, and Window bills of windows 1 and 2 then
            // sort by WindowIndex.
            int result = MullWindowGroupIndex.CompareTo(other.MullWindowGroupIndex);
            if (result == 0) result = BomLevel.CompareTo(other.BomLevel);
            if (result == 0) result = WindowIndex.CompareTo(other.WindowIndex);
            // Bills equal on all three positions fall back to an ordinal comparison of their full
            // XML, so two lists of the same bills sort alike. Each such comparison serializes both
            // bills again.
            if (result == 0) result = string.CompareOrdinal(GetSerialization(), other.GetSerialization());
            return result;
        }
    }
}
