/*
 * Carries one named take-off value, a decimal and/or a string, that can travel through the
 * DataContract serializer or through a hand-written XML form. GetSerialization writes a
 * UnitTakeoffData element with Name, StringValue and NumericValue children, each holding its text
 * in a Value attribute. LoadSerialization reads that same shape back, so the element names on the
 * two sides must change together.
 */
using System.Runtime.Serialization;
using TormeVex;

namespace WeltaRia
{
	[DataContract(Namespace = "http://vendor.example/types")]
	public class UnitTakeoffData
	{
		public UnitTakeoffData()
		{
		}

		public UnitTakeoffData(string Name, decimal NumericValue)
		{
			this.Name = Name;
			this.NumericValue = NumericValue;
		}

		public UnitTakeoffData(string Name, decimal NumericValue, string StringValue)
		{
			this.Name = Name;
			this.NumericValue = NumericValue;
			this.StringValue = StringValue;
		}

		public UnitTakeoffData(string Name, string StringValue)
		{
			this.Name = Name;
			this.NumericValue = NumericValue;
			this.StringValue = StringValue;
		}

		[DataMember]
		public string Name { get; set; }

		[DataMember]
		public decimal NumericValue { get; set; }

		[DataMember]
		public string StringValue { get; set; }

		/// <summary>
		/// Copies all three members into a new instance; they are strings and a decimal, so the
		/// copy shares no mutable state with the original.
		/// </summary>
		public UnitTakeoffData Clone()
		{
			return new UnitTakeoffData
			{
				Name = this.Name,
				NumericValue = this.NumericValue,
				StringValue = this.StringValue,
			};
		}

		public void GetSerialization(System.Xml.XmlWriter myXmlTextWriter)
		{
			myXmlTextWriter.WriteStartElement("UnitTakeoffData");

			myXmlTextWriter.WriteStartElement("Name");
			myXmlTextWriter.WriteAttributeString("Value", Name);
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("StringValue");
			myXmlTextWriter.WriteAttributeString("Value", StringValue);
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("NumericValue");
			// Invariant culture keeps the decimal separator fixed, so 1.5 is written as "1.5" and
			// never "1,5"; the invariant parse in LoadSerialization depends on this.
			myXmlTextWriter.WriteAttributeString("Value", NumericValue.ToString(System.Globalization.CultureInfo.InvariantCulture));
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// A null node leaves the instance unchanged. Unknown child elements are skipped, and a
		/// missing child leaves its property at its current value.
		/// </summary>
		public void LoadSerialization(System.Xml.XmlNode node)
		{
			if (node != null)
			{
				foreach (System.Xml.XmlNode childNode in node.ChildNodes)
				{
					if (childNode.NodeType == System.Xml.XmlNodeType.Element)
					{
						switch (childNode.Name)
						{
							case "Name": Name = XmlUtilities.GetAttrValue(childNode); break;
							case "StringValue": StringValue = XmlUtilities.GetAttrValue(childNode); break;
							// decimal.Parse throws if the attribute text is not a number in
							// invariant form, and any members read before it stay assigned.
							case "NumericValue": NumericValue = decimal.Parse(XmlUtilities.GetAttrValue(childNode), System.Globalization.CultureInfo.InvariantCulture); break;
						}
					}
				}
			}
		}
	}
}
