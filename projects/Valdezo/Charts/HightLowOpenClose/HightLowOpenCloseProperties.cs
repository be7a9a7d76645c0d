/*
 * Holds the high-low-open-close chart's pen width and colour, raising OnPropertiesChanged only
 * when a value actually changes. Clone, Reset and the XML pair copy, restore and persist the same
 * two settings.
 */
using System;
using System.Drawing;
using System.Xml;
using System.Collections;
using System.ComponentModel;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Styles;
namespace Valdezo.Charts.HightLowOpenClose
{
	/// <summary>
	/// Style properties of the high-low-open-close chart.
	/// </summary>
	public class HightLowOpenCloseProperties : Properties
    {
		int penSize;
		Color penColor;
		public bool Clone (HightLowOpenCloseProperties hlocProperties)
		{
			try
			{
				PenColor = hlocProperties.PenColor;
				PenSize = hlocProperties.PenSize;
				return true;
			}
			catch
			{
				return false;
			}
		}
		public HightLowOpenCloseProperties()
		{
			penSize = 1;
			penColor = Color.Black;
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

		[NotifyParentPropertyAttribute(true),
		DefaultValue(typeof(Color), "Black")]
		public Color PenColor
		{
			get{return penColor;}
			set
			{
				if (penColor != value)
				{
					penColor = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

        /// <summary>
        /// Writes the fields directly, so no change notification is raised.
        /// </summary>
        public override void Reset()
        {
            penSize = 1;
            penColor = Color.Black;
        }

        public override IDictionary GenerateXmlStyle()
        {
            Hashtable docTable = new Hashtable();
            docTable.Add("Name",XmlName);
            docTable.Add("Type",GetType());
            // The colour is stored as an HTML colour string, which RetrieveXmlStyle reads back
            // with ColorTranslator.FromHtml.
            docTable.Add("PenColor",ColorTranslator.ToHtml(PenColor));
            docTable.Add("PenSize",PenSize);
            return docTable;
        }

        public override bool RetrieveXmlStyle(XmlNode xmlDoc)
        {
            try
            {
                // A missing element or bad text returns false, and PenColor stays applied if only
                // PenSize fails to parse.
                PenColor = System.Drawing.ColorTranslator.FromHtml(((XmlNode)xmlDoc["PenColor"]).InnerXml);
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
