// Writes a chart's style to an XML document and reads it back, leaving out the style nodes the
// chart's IgnoreNode names.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Xml;
using Valdezo.Glib;
using Valdezo.Glib.Styles;

namespace Valdezo.Utils.Serialization
{
	public class SerializeUtils : IDisposable
	{
		private XmlDocument document;

		/// <summary>The child node of parent that holds the given style: the one whose Name is its XmlName.</summary>
		public static XmlNode QueryXml(XmlNode parent, IStyleSerializer style)
		{
			foreach (XmlNode child in parent.ChildNodes)
				if (child["Name"] != null && child["Name"].InnerXml == style.XmlName)
					return child;
			return parent[style.XmlName];
		}

		/// <summary>The chart's style as a document: a ChartStyle element under the ValdezoChart root.</summary>
		public XmlDocument GetDocument(ValdezoChart chart)
		{
			document = new XmlDocument();
			XmlElement root = document.CreateElement("ValdezoChart");
			root.SetAttribute("Chart", chart.Chart.ToString());
			document.AppendChild(root);
			Write(root, "ChartStyle", chart.Style.GenerateXmlStyle(), chart.IgnoreNode);
			return document;
		}

		/// <summary>
		/// Applies the document's style to the chart; the nodes named in the chart's IgnoreNode keep
		/// the chart's current values.
		/// </summary>
		public void SetDocument(XmlDocument doc, ValdezoChart chart)
		{
			XmlNode loaded = doc.DocumentElement["ChartStyle"];
			if (loaded == null)
				throw new XmlException("The document holds no ChartStyle.");
			if (chart.IgnoreNode != null)
			{
				XmlNode current = new SerializeUtils().GetStyleNode(chart, null);
				foreach (object name in chart.IgnoreNode)
				{
					string key = XmlConvert.EncodeLocalName(Convert.ToString(name));
					XmlNode old = loaded[key], keep = current[key];
					if (old != null) loaded.RemoveChild(old);
					if (keep != null) loaded.AppendChild(loaded.OwnerDocument.ImportNode(keep, true));
				}
			}
			chart.Style.RetrieveXmlStyle(loaded);
			document = doc;
		}

		public void Save(string filename, ValdezoChart chart)
		{
			GetDocument(chart).Save(filename);
		}

		public void Load(string filename, ValdezoChart chart)
		{
			XmlDocument doc = new XmlDocument();
			doc.Load(filename);
			SetDocument(doc, chart);
		}

		/// <summary>The names of the style groups (nodes with nodes of their own) the chart writes.</summary>
		public object[] GetXmlStyles(ValdezoChart chart)
		{
			return StyleNames(GetStyleNode(chart, null));
		}

		/// <summary>The names of the style groups in the file.</summary>
		public object[] GetXmlStyles(string filename, ValdezoChart chart)
		{
			XmlDocument doc = new XmlDocument();
			doc.Load(filename);
			return StyleNames(doc.DocumentElement["ChartStyle"]);
		}

		public void Dispose()
		{
			document = null;
		}

		private XmlNode GetStyleNode(ValdezoChart chart, object[] ignore)
		{
			XmlDocument doc = new XmlDocument();
			XmlElement root = doc.CreateElement("ValdezoChart");
			doc.AppendChild(root);
			Write(root, "ChartStyle", chart.Style.GenerateXmlStyle(), ignore);
			return root["ChartStyle"];
		}

		private static object[] StyleNames(XmlNode styleNode)
		{
			ArrayList names = new ArrayList();
			if (styleNode != null)
				foreach (XmlNode child in styleNode.ChildNodes)
					if (child.FirstChild is XmlElement)
						names.Add(XmlConvert.DecodeName(child.Name));
			return names.ToArray();
		}

		private static void Write(XmlNode parent, string key, object value, object[] ignore)
		{
			if (ignore != null && Array.IndexOf(ignore, key) >= 0)
				return;
			XmlElement element = parent.OwnerDocument.CreateElement(XmlConvert.EncodeLocalName(key));
			parent.AppendChild(element);
			IDictionary table = value as IDictionary;
			if (table != null)
			{
				foreach (DictionaryEntry entry in table)
					Write(element, Convert.ToString(entry.Key), entry.Value, null);
			}
			else
				element.InnerText = Convert.ToString(value, CultureInfo.InvariantCulture);
		}
	}
}
