/*
 * Models one price mod or discount and carries it in two forms: an XML element with one attribute
 * per field, and a versioned binary record. WriteSerialization pairs with LoadSerialization, and
 * GetBinarySerialization with LoadBinarySerialization. In the binary pair, fields are read back in
 * exactly the order they were written. ModOverrideType survives the XML round trip only when both
 * calls get IsPriceMod true. The full constructor also copies Value into OriginalValue.
 */
using System.Collections.Generic;
using System;
using System.Globalization;
using System.Xml;
using WeltaRia.WebCommon;

namespace TormeVex.NameValue
{
    /// <summary>
    /// A price mod or discount: a name, its value as text (ValueD reads and sets it as a number),
    /// whether it shows, whether it is custom or overridden, and the group it belongs to.
    /// </summary>
    [Serializable]
    public partial class clsNameValueVisible : AWTSBinarySerialization, ICloneable
    {
        /// <summary>
        /// Sets only Name and Value. Visible and the other flags stay false and OriginalValue stays
        /// null, so WriteSerialization then omits OriginalValue.
        /// </summary>
        public clsNameValueVisible(string name, string value)
        {
            Name = name;
            Value = value;
        }

        /// <summary>
        /// Written first in each binary record; LoadBinarySerialization rejects any record whose
        /// leading version differs.
        /// </summary>
        private const short m_iBinarySerializeVersion = 1;

        /// <summary>
        /// A new item is visible, not custom and not overridden, with value "0", so ValueD reads 0.
        /// </summary>
        public clsNameValueVisible() : this(string.Empty, "0", true, false, false) { }

        public clsNameValueVisible(string Name, string Value, bool Visible) : this(Name, Value, Visible, false, false) { }

        public clsNameValueVisible(string Name, string Value, bool Visible, bool Custom, bool Override)
        {
            this.Name = Name;
            this.Value = Value;
            this.Visible = Visible;
            this.Custom = Custom;
            this.Override = Override;
            // OriginalValue starts equal to Value, so an item built this way carries both
            // attributes in its XML.
            OriginalValue = Value;
        }

        public string Name { get; set; }

        public string Value { get; set; }

        /// <summary>Value as a number (0 when the text is empty), in the machine's culture, as the first commit writes and reads modifiers' values.</summary>
        public double ValueD
        {
            // Non-numeric text makes double.Parse throw a FormatException; only null or empty text
            // gives 0.
            get { return string.IsNullOrEmpty(Value) ? 0 : double.Parse(Value, CultureInfo.CurrentCulture); }
            // Formats with the current culture: 2.5 becomes "2,5" under a comma-decimal culture,
            // and the getter reads that back correctly only under a culture with the same
            // separator.
            set { Value = value.ToString(CultureInfo.CurrentCulture); }
        }

        public bool Visible { get; set; }

        public bool Custom { get; set; }

        public bool Override { get; set; }

        /// <summary>The value before it was overridden.</summary>
        public string OriginalValue { get; set; }

        public PriceModOverrideType ModOverrideType { get; set; }

        public string Grouper { get; set; }

        public object Clone()
        {
            // The copy is shallow, but every field is a string, bool or enum, so changing a
            // property on the copy leaves the original unchanged.
            return MemberwiseClone();
        }

        /// <summary>
        /// One element with the fields as attributes; a price mod (IsPriceMod) also carries its
        /// override type.
        /// </summary>
        public void WriteSerialization(string ElementName, XmlWriter oWriter, bool IsPriceMod)
        {
            oWriter.WriteStartElement(ElementName);
            oWriter.WriteAttributeString("Name", Name);
            oWriter.WriteAttributeString("Value", Value);
            // bool.ToString writes "True" or "False", which bool.Parse in LoadSerialization
            // accepts.
            oWriter.WriteAttributeString("Visible", Visible.ToString());
            oWriter.WriteAttributeString("Custom", Custom.ToString());
            oWriter.WriteAttributeString("Override", Override.ToString());
            // A null OriginalValue or Grouper is left out, and LoadSerialization then keeps
            // whatever the target object already holds.
            if (OriginalValue != null)
            {
                oWriter.WriteAttributeString("OriginalValue", OriginalValue);
            }
            if (Grouper != null)
            {
                oWriter.WriteAttributeString("Grouper", Grouper);
            }
            if (IsPriceMod)
            {
                // Written as the enum's number in the invariant culture, e.g. ManualOverride as
                // "1".
                oWriter.WriteAttributeString("ModOverrideType", ((int)ModOverrideType).ToString(CultureInfo.InvariantCulture));
            }
            oWriter.WriteEndElement();
        }

        /// <summary>Reads what WriteSerialization writes; a missing attribute keeps the current value.</summary>
        public void LoadSerialization(XmlNode Node, bool IsPriceMod)
        {
            XmlAttributeCollection attributes = Node.Attributes;
            // Each attribute is looked up by name, so attribute order in the element does not
            // matter.
            if (attributes["Name"] != null) Name = attributes["Name"].Value;
            if (attributes["Value"] != null) Value = attributes["Value"].Value;
            // Any text other than a true or false word makes bool.Parse throw.
            if (attributes["Visible"] != null) Visible = bool.Parse(attributes["Visible"].Value);
            if (attributes["Custom"] != null) Custom = bool.Parse(attributes["Custom"].Value);
            if (attributes["Override"] != null) Override = bool.Parse(attributes["Override"].Value);
            if (attributes["OriginalValue"] != null) OriginalValue = attributes["OriginalValue"].Value;
            if (attributes["Grouper"] != null) Grouper = attributes["Grouper"].Value;
            // Without IsPriceMod, any ModOverrideType attribute is ignored and the current value
            // stays.
            if (IsPriceMod && attributes["ModOverrideType"] != null)
            {
                ModOverrideType = (PriceModOverrideType)int.Parse(attributes["ModOverrideType"].Value, CultureInfo.InvariantCulture);
            }
        }

        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            // Version first, then fields in a fixed order that LoadBinarySerialization reads back
            // one for one.
            writer.WriteOptimized(m_iBinarySerializeVersion);
            writer.Write(Name);
            writer.Write(Value);
            writer.Write(Visible);
            writer.Write(Custom);
            writer.Write(Override);
            writer.Write(OriginalValue);
            // The enum travels as its integer value and is cast back on load; a number with no
            // named member still loads as that number.
            writer.WriteOptimized(Convert.ToInt32(ModOverrideType));
            writer.Write(Grouper);
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            // A record written with any other version stops the load with an exception before any
            // field is set.
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }
            Name = reader.ReadString();
            Value = reader.ReadString();
            Visible = reader.ReadBoolean();
            Custom = reader.ReadBoolean();
            Override = reader.ReadBoolean();
            OriginalValue = reader.ReadString();
            ModOverrideType = (PriceModOverrideType)reader.ReadOptimizedInt32();
            Grouper = reader.ReadString();
            // Only a top-level load closes the reader. A parent reading this item as part of its
            // own record keeps the reader open for its remaining fields.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
    }
}
