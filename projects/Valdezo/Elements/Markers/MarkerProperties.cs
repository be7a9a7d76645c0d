// The size and shape of the markers drawn at data points.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml;
using Valdezo.Utils.Serialization;

namespace Valdezo.Elements.Markers
{
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class MarkerProperties : IStyleSerializer
	{
		/// <summary>
		/// Defaults to a 5 by 5 marker drawn as a star and serialised under the name
		/// MarkerProperties.
		/// </summary>
		private Size markerSize = new Size(5, 5);
		private MarkerType markerType = MarkerType.Star;
		private string name = "MarkerProperties";
		private object[] ignoreNode;

		public event EventHandler PropertiesChanged;

		public Size MarkerSize
		{
			get { return markerSize; }
			// Raises PropertiesChanged only when the value actually changes; MarkerType follows
			// the same rule.
			set { if (markerSize != value) { markerSize = value; OnPropertiesChanged(); } }
		}

		public MarkerType MarkerType
		{
			get { return markerType; }
			set { if (markerType != value) { markerType = value; OnPropertiesChanged(); } }
		}

		private void OnPropertiesChanged()
		{
			if (PropertiesChanged != null) PropertiesChanged(this, EventArgs.Empty);
		}

		[Browsable(false)]
		public string XmlName { get { return name; } set { name = value; } }
		[Browsable(false)]
		public object[] IgnoreNode { get { return ignoreNode; } set { ignoreNode = value; } }

		public IDictionary GenerateXmlStyle()
		{
			Hashtable docTable = new Hashtable();
			docTable.Add("Name", XmlName);
			docTable.Add("Type", GetType());
			// Writes the size as "width,height", for example "5,5", the form that RetrieveXmlStyle
			// splits on the comma.
			docTable.Add("MarkerSize", markerSize.Width + "," + markerSize.Height);
			docTable.Add("MarkerType", markerType.ToString());
			return docTable;
		}

		/// <summary>
		/// Returns false on any failure: a missing node, a non-numeric size or an unknown type
		/// name. The size is set before the type, so a bad type name leaves the new size in place
		/// with its change event already raised.
		/// </summary>
		public bool RetrieveXmlStyle(XmlNode xmlDoc)
		{
			try
			{
				string[] size = xmlDoc["MarkerSize"].InnerXml.Split(',');
				MarkerSize = new Size(int.Parse(size[0]), int.Parse(size[1]));
				MarkerType = (MarkerType)Enum.Parse(typeof(MarkerType), xmlDoc["MarkerType"].InnerXml);
				return true;
			}
			catch
			{
				return false;
			}
		}
	}
}
