/*
 * Holds four bubble settings: maximum bubble size, the mono switch, the mono color and lighting.
 * Each setter raises OnPropertiesChanged only when it receives a different value. Clone copies the
 * settings from another instance through the setters. GenerateXmlStyle and RetrieveXmlStyle write
 * and read them under matching keys, with the color stored as an HTML color string.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Xml;

using Valdezo.Glib.Axis;
using Valdezo.Elements.Legend;
using Valdezo.Glib.Styles;


namespace Valdezo.Charts.Bubble
{
	public class BubbleProperties : Properties
	{

		public BubbleProperties()
		{
		}

		#region Properties


		/// <summary>
		/// These initial values match the DefaultValue attributes on the properties below.
		/// </summary>
		private Size bubbleMaxSize = new Size(200,200);
		private bool monoColor = false;
		private Color chartColor = Color.DarkBlue;
		private bool lighting = false;

		[NotifyParentProperty(true)]
		[DefaultValue(typeof(Size), "200,200")]
		public Size BubbleMaxSize
		{
			get
			{
				return bubbleMaxSize;
			}
			set
			{
				if (bubbleMaxSize != value)
				{
					bubbleMaxSize = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[NotifyParentProperty(true)]
		[DefaultValue(typeof(Color),"DarkBlue")]
		public Color ChartMonoColor
		{
			get
			{
				return chartColor;
			}
			set
			{
				if (chartColor != value)
				{
					chartColor = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[NotifyParentProperty(true)]
		[DefaultValue(false)]
		public bool MonoColor
		{
			get
			{
				return monoColor;
			}
			set
			{
				if (monoColor != value)
				{
					monoColor = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		
		[NotifyParentProperty(true)]
		[DefaultValue(false)]
		public bool Lighting
		{
			get
			{
				return lighting;
			}
			set
			{
				if (lighting != value)
				{
					lighting = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region Operational
		/// <summary>
		/// Copies through the setters, so each differing value raises its own change event. Returns
		/// false if anything throws, such as on a null argument, with any earlier copies already
		/// applied.
		/// </summary>
		public bool Clone(BubbleProperties bubbleProperties)
		{

			try
			{
				this.MonoColor = bubbleProperties.MonoColor;
				this.Lighting = bubbleProperties.Lighting;
				this.BubbleMaxSize = bubbleProperties.BubbleMaxSize;
				this.ChartMonoColor = bubbleProperties.ChartMonoColor;
				return true;
			}
			catch 
			{
				return false;
			}

		}
		#endregion

		/// <summary>
		/// "Type" holds the runtime type, and width and height are stored as separate keys, the
		/// same ones RetrieveXmlStyle reads back.
		/// </summary>
		public override IDictionary GenerateXmlStyle()
		{

			Hashtable t = new Hashtable();
			
			t.Add("Name", this.XmlName);
			t.Add("Type", this.GetType());


			t.Add("BubbleMaxSize-Width", this.BubbleMaxSize.Width);
			t.Add("BubbleMaxSize-Height", this.BubbleMaxSize.Height);
			t.Add("ChartMonoColor", ColorTranslator.ToHtml(this.ChartMonoColor));
			t.Add("Lighting", this.Lighting);
			t.Add("MonoColor", this.MonoColor);			

			return t;
		}

		/// <summary>
		/// Reads each child element's inner text in order. A missing element or unparsable text
		/// ends the read with false, leaving the values set before it changed. The size is applied
		/// only after both numbers parse.
		/// </summary>
		public override bool RetrieveXmlStyle(System.Xml.XmlNode xmlDoc)
		{
			try 
			{
				this.Lighting = Boolean.Parse(xmlDoc["Lighting"].InnerXml);
				this.MonoColor = Boolean.Parse(xmlDoc["MonoColor"].InnerXml);
				this.ChartMonoColor = ColorTranslator.FromHtml(xmlDoc["ChartMonoColor"].InnerXml);
				int width = int.Parse(xmlDoc["BubbleMaxSize-Width"].InnerXml);
				int height = int.Parse(xmlDoc["BubbleMaxSize-Height"].InnerXml);
				this.BubbleMaxSize = new Size(width, height);
			}
			catch
			{
				return false;
			}


			return true;
		}
	}
}
