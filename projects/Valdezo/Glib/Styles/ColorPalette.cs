/*
 * Base for colour palettes. Each subclass supplies its colours through GetColor, which Palettes
 * calls on first read and then caches; only an exact CustomPalette may replace them. Alpha,
 * Wireframe and GrayScale raise ValueChanged only when their value changes. Only Alpha and
 * Wireframe are written to the style hashtable and read back from XML, and Clone copies those two
 * plus the colours.
 */
using System;
using System.Drawing;
using System.Xml;
using System.Collections;
using System.ComponentModel;
using Valdezo.Utils.Serialization;

namespace Valdezo.Glib.Styles
{
	[TypeConverterAttribute(typeof(ExpandableObjectConverter))]
	public abstract class ColorPalette : IStyleSerializer
	{
		/// <summary>
		/// Null until Palettes is first read; derived classes can set it directly.
		/// </summary>
		protected Color[] paletteColor;
		private bool wireframe;
		/// <summary>
		/// 255 is fully opaque, and ShouldSerializeAlpha treats it as the default.
		/// </summary>
		private byte alpha = 255;
		private bool grayscale;
		private string xmlname = string.Empty;
		private object[] ignorNode;
		/// <summary>
		/// Virtual, so a derived class can override the event; no member of this class raises it.
		/// </summary>
		public virtual event EventHandler UseCustomPalette;
		public event EventHandler ValueChanged;

        #region Constructors..
		protected ColorPalette()
		{
            // Every derived palette gets this XmlName unless it is changed later.
            xmlname = "ColorPalette";
		}
		#endregion

		#region Interface ICloneable
		/// <summary>
		/// Copies only Alpha and Wireframe, plus the colours when the target is exactly
		/// CustomPalette; GrayScale is not copied.
		/// </summary>
		public bool Clone(ColorPalette colorPalette)
		{
			try
			{
				// Each copied setter raises ValueChanged when its value differs; a null argument
				// throws here and the method returns false.
				this.Alpha = colorPalette.Alpha;
				this.Wireframe = colorPalette.Wireframe;
				// Assigning Palettes raises UseCustomPalette on the target.
				if (this.GetType() == typeof(CustomPalette)) this.Palettes = colorPalette.Palettes;
				return true;
			}
			catch
			{
				return false;
			}
		}
		#endregion

		#region InterfaceSerialized
		protected abstract Color[] GetColor();

		/// <summary>
		/// Palettes and GrayScale are left out, so they are not restored from XML.
		/// </summary>
		public System.Collections.IDictionary GenerateXmlStyle()
		{
			Hashtable xmlStyle = new Hashtable();
			xmlStyle.Add("Name", XmlName);
			xmlStyle.Add("Type", this.GetType());
			xmlStyle.Add("Alpha",Alpha);
			xmlStyle.Add("Wireframe",Wireframe);
			return xmlStyle;
		}
			
		/// <summary>
		/// A failure partway leaves Alpha changed even when Wireframe fails to parse.
		/// </summary>
		public bool RetrieveXmlStyle(XmlNode xmlDoc)
		{
			try
			{	
				// byte.Parse throws on values above 255 or below 0, and the catch then returns
				// false.
				Alpha = byte.Parse(xmlDoc["Alpha"].InnerXml);
				Wireframe = bool.Parse(xmlDoc["Wireframe"].InnerXml);
				return true;
			}
			catch
			{
				return false;
			}
		}

		[
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false),
        ]
        public string XmlName { get => xmlname; set => xmlname = value; }

		[
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)
        ]
        public object[] IgnoreNode { get => ignorNode; set => ignorNode = value; }
		#endregion
		#region Properties...
		[
			NotifyParentProperty(true), 
			Description("Idicated draw only outline"),
			DefaultValue(false)
		]
		public bool Wireframe
		{
			get {return wireframe;}
			set
			{
				if(wireframe != value)
				{
					wireframe = value;
					if (ValueChanged != null) ValueChanged(this,EventArgs.Empty);
				}
			}
		}

		[
			Description("Idicated draw grayscale graphics object."),
			Browsable(false),
			DefaultValue(false)
		]
		public virtual bool GrayScale
		{
			get {return grayscale;}
			set
			{
				if(grayscale != value)
				{
					grayscale = value;
					if (ValueChanged != null) ValueChanged(this,EventArgs.Empty);
				}
			}
		}

		[
			Description("The alpha value indicates the transparency of the color."),
			DefaultValue((byte)255),
			NotifyParentProperty(true)
		]
		public byte Alpha
		{
			get{return alpha;}
			set
			{
				if(alpha != value)
				{
					alpha = value;
					if (ValueChanged != null) ValueChanged(this,EventArgs.Empty);
				}
			}
		}

		[ 
			Description("The collection of the color."), 
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
            Browsable(true)
		]
		public virtual Color[] Palettes
		{
			get 
			{ 
				// The built-in colours are built lazily on first read and cached.
				if (paletteColor == null) paletteColor = GetColor();
				return paletteColor;
			}
			set 
			{
				// Built-in palettes silently ignore assignment; only an exact CustomPalette
				// accepts new colours.
				if (this.GetType() != typeof(CustomPalette)) return;
				paletteColor = value;
			}
		}

		/// <summary>
		/// Follows the ShouldSerialize naming pattern of System.ComponentModel: the designer
		/// persists Alpha only when it is not 255.
		/// </summary>
		private bool ShouldSerializeAlpha()
		{
			return !(alpha == 255);
		}

		/// <summary>
		/// Returns false, so the designer never persists the colours unless a subclass overrides
		/// this.
		/// </summary>
		protected virtual bool ShouldSerializePalettes()
		{
			return false;
		}
		#endregion
	}
}
