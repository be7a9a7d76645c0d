/*
 * Holds the candlestick chart's two settings, candle colour scheme and pen width. Each setter
 * raises OnPropertiesChanged only when the value actually changes. Clone copies both through the
 * setters; Reset restores BlackWhite and 1 without raising a notification; the XML pair writes and
 * reads both values by element name.
 */
using System;
using System.Xml;
using System.Collections;
using System.ComponentModel;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Styles;
namespace Valdezo.Charts.HightLowOpenClose
{
	/// <summary>
	/// Style properties of the candlestick chart.
	/// </summary>
	public class CandleStickProperties : Properties
    {
		CandleColor candleColor;
		int penSize;
		public bool Clone (CandleStickProperties candleStickProperties)
		{
			try
			{
				CandleColor = candleStickProperties.CandleColor;
				PenSize = candleStickProperties.PenSize;
				return true;
			}
			catch
			{
				return false;
			}
		}
		public CandleStickProperties()
		{
			// These match the DefaultValue attributes on the properties.
			candleColor = CandleColor.BlackWhite;
			penSize = 1;
		}

		[NotifyParentPropertyAttribute(true),
		DefaultValue(CandleColor.BlackWhite)]
		public CandleColor CandleColor
		{
			get{return candleColor;}
			set
			{
				if (candleColor != value)
				{
					candleColor = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[DefaultValue(1),
		NotifyParentPropertyAttribute(true)]
		public int PenSize
		{
			get{return penSize;}
			set
			{
				if (penSize != value)
				{
					penSize = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

        public override void Reset()
        {
            candleColor = CandleColor.BlackWhite;
            penSize = 1;
        }

        public override IDictionary GenerateXmlStyle()
        {
            Hashtable docTable = new Hashtable();
            docTable.Add("Name",XmlName);
            docTable.Add("Type",GetType());
            docTable.Add("CandleColor",CandleColor);
            docTable.Add("PenSize",PenSize);
            return docTable;
        }

        public override bool RetrieveXmlStyle(XmlNode xmlDoc)
        {
            try
            {
                // Enum.Parse expects the member name as written, e.g. RedWhite. A missing element
                // or bad text returns false, and CandleColor stays applied if only PenSize fails.
                CandleColor = (CandleColor)System.Enum.Parse(typeof(CandleColor), ((XmlNode)xmlDoc["CandleColor"]).InnerXml);
                PenSize = int.Parse(((XmlNode)xmlDoc["PenSize"]).InnerXml);
                return true;
            }
            catch
            {
                return false;
            }
        }
    }
}
