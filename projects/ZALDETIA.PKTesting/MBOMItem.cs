/*
 * Holds an item's ID, value and custom-order flag and converts it to and from a small XML
 * fragment. GetSerialization writes an MBOMItem element with ID, Value and CustomOrder children.
 * The string overload of LoadSerialization parses the text and passes the root element to the node
 * overload, which reads each child through GetNodeValue. A missing child leaves its property
 * unchanged.
 */
namespace ZALDETIA.PKTesting
{
	using System;
	using System.Globalization;
	using System.IO;
	using System.Text;
	using System.Windows.Forms;
	using System.Xml;
	using TormeVex;
	using ZALDETIA.ErrorHandler;
	
	public class MBOMItem
	{
		private String m_sID;
		private float m_fValue;
		private bool m_bCustomOrder;


		#region Properties
		public string ID
		{
			get
			{
				return m_sID;
			}
			set
			{
				m_sID = value;
			}
		}

		public float Value
		{
			get
			{
				return m_fValue;
			}
			set
			{
				m_fValue = value;
			}
		}

		public bool CustomOrder
		{
			get
			{
				return m_bCustomOrder;
			}
			set
			{
				m_bCustomOrder = value;
			}
		}
		#endregion



		#region Serialization
		public string GetSerialization()
		{
			StringBuilder stringBuilder = new StringBuilder();
			XmlWriter outputer = XmlWriter.Create(stringBuilder, XmlSettingHelper.GetSettings());
			outputer.WriteStartElement("MBOMItem");

			System.IFormatProvider fformat = CultureInfo.InvariantCulture;

			outputer.WriteStartElement("ID");
			outputer.WriteString(this.ID);
			outputer.WriteEndElement();

			outputer.WriteStartElement("Value");
			// The float is widened to double and rounded to six decimals, so 1.23456789 is written
			// as 1.234568, with a dot as the separator.
			outputer.WriteString(Math.Round(this.Value, 6).ToString(fformat));
			outputer.WriteEndElement();

			outputer.WriteStartElement("CustomOrder");
			outputer.WriteString(CustomOrder.ToString());
			outputer.WriteEndElement();

			outputer.WriteEndElement();
			outputer.Flush();
			outputer.Close();

			return stringBuilder.ToString();
		}

		public void LoadSerialization(string serialization)
		{
			XmlDocument xmldoc = new XmlDocument();
			xmldoc.LoadXml(serialization);
			LoadSerialization(xmldoc.DocumentElement);
		}

		public void LoadSerialization(XmlNode node)
		{
			System.IFormatProvider fformat = CultureInfo.InvariantCulture;
			XmlNode n;

			if (node.Attributes != null)
			{
				// A CultureInfo attribute on the root replaces the invariant culture for parsing
				// Value; GetSerialization never writes this attribute.
				n = node.Attributes.GetNamedItem("CultureInfo");
				if (n != null)
				{
					fformat = new CultureInfo(n.Value, true);
				}
			}

			n = node.SelectSingleNode("ID");
			if (n != null)
			{
					this.ID = GetNodeValue(n);
			}

			n = node.SelectSingleNode("Value");
			if (n != null)
			{
				this.Value = float.Parse(GetNodeValue(n), fformat);
			}

			n = node.SelectSingleNode("CustomOrder");
			if (n != null)
			{
				// bool.Parse accepts the True or False text written above, in any case, and throws
				// on anything else.
				this.CustomOrder = bool.Parse(GetNodeValue(n));
			}
		}

		private static string GetNodeValue(XmlNode n)
		{
			// If the element has any attributes, the first one's value is used instead of its
			// inner text.
			if (n.Attributes != null && n.Attributes.Count > 0)
				return n.Attributes[0].Value;
			return n.InnerText;
		}
		#endregion
	}
}
