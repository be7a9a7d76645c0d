// A style that writes itself to, and reads itself from, the chart's XML style document.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml;

namespace Valdezo.Utils.Serialization
{
	public interface IStyleSerializer
	{
		string XmlName { get; set; }
		object[] IgnoreNode { get; set; }
		IDictionary GenerateXmlStyle();
		bool RetrieveXmlStyle(XmlNode xmlDoc);
	}
}
