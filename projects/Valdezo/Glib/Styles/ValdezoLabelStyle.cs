using System;
using System.Collections;
using System.Drawing;
using System.Xml;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Web.UI;
using Valdezo.Glib.Container.Layout;
using Valdezo.Utils.Serialization;

namespace Valdezo.Glib.Styles
{
	/// <summary>
	/// The style of the label elements.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	[Category("Appearance")]
	public class ValdezoLabelStyle : ElementStyle, IStyleSerializer
	{
		Position dockPosition;
		bool visible;
		string text;
		StringAlignment textAligment;
		Font font;
		Point location;
		Size size;
		string name;
		object[] ignoreNode;
	
		/// <summary>
		/// Event triggered when the any value is changed.
		/// </summary>
		public event EventHandler ValueChanged;

		/// <summary>
		/// Event that is raised when the style is dock position is changed
		/// </summary>
		public event EventHandler DockPositionChanged;
		
		/// <summary>
		/// Event that is raised when the style is Location is changed
		/// </summary>
		public event EventHandler LocationChanged;

		/// <summary>
		/// Event that is raised when the style is Size is changed
		/// </summary>
		public event EventHandler SizeChanged;
		
		/// <summary>
		/// Event that is raised when the style is visible changed
		/// </summary>
		public event EventHandler VisibleChanged;

		/// <summary>
		/// The constructor of default ValdezoLabelStyle class
		/// </summary>
		public ValdezoLabelStyle()
		{
			// Font stays null here, so GenerateXmlStyle writes no font keys until a font is set.
			textAligment = StringAlignment.Center;
			size = Size.Empty;
			location = Point.Empty;
		}

		/// <summary>
		/// The Size of the Label
		/// </summary>
		[Description("The height and width of the control.")]
		public Size Size
		{
			get
			{
				return size;
			}
			set
			{
				// Size compares by value, so assigning an equal size raises no event.
				if (!size.Equals(value))	
				{
					size = value;
					if (SizeChanged!=null)
						SizeChanged(this,EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The location of the Label
		/// </summary>
		[Description("The coordinates of the upper-left corner of the control relative to the upper-left corner of its container.")]
		public Point Location
		{
			get
			{
				return location;
			}
			set
			{
				if (!location.Equals(value))	
				{
					location = value;
					if (LocationChanged!=null)
						LocationChanged(this,EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The Position of the Label, the values for the construction of the charts
		/// </summary>
		[Description("The docking position of the label")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Position DockPosition
		{
			get{return dockPosition;}
			set
			{
				if (dockPosition!=value)	
				{
					// Going from a horizontal dock (Top or Bottom) to a vertical one (Left or
					// Right) makes the label a square whose side is the old height. For example,
					// 300x40 docked at Top becomes 40x40 at Left. The change goes through the Size
					// property, so SizeChanged fires first.
					if (((dockPosition == Position.Bottom )||( dockPosition == Position.Top))&&((value == Position.Left) ||( value == Position.Right)))
					{
						int Width = size.Height;
						Size = new Size(Width,Width);
					}
					else if (((dockPosition == Position.Left) ||( dockPosition == Position.Right))&&((value == Position.Top) ||( value == Position.Bottom)))
					{
						// Going from a vertical dock to a horizontal one makes a square whose side
						// is the old width. For example, 40x300 at Left becomes 40x40 at Top.
						// Other moves, such as Top to Bottom or to and from Custom, keep the size.
						int Height = size.Width;
						Size = new Size(Height,Height);		
					}
					
					// The field is set only after the resize, so SizeChanged handlers still see
					// the old dock position.
					dockPosition = value;
					if (DockPositionChanged!=null)
						DockPositionChanged(this,EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Visible or not visible
		/// </summary>
		[Description("Determines whether the label is visible or hidden.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(false)]
		public bool Visible
		{
			get
			{
				return visible;
			}
			set
			{
				if (visible!=value)
				{
					visible = value;
					// ElementStyleChanged is raised before VisibleChanged. Text, TextAlignment and
					// Font raise only ElementStyleChanged.
					this.OnElementStyleChanged(EventArgs.Empty);
					if (VisibleChanged!=null)
						VisibleChanged(this,EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The text of the label
		/// </summary>
		[Description("The text contained in the control")]
		public string Text
		{
			get
			{
				return text;
			}
			set
			{
				if (text!=value)	
				{
					text = value;
					this.OnElementStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The staring aligment of the text
		/// </summary>
		[DefaultValue(StringAlignment.Center)]
		[Description("Determines the position of the text within the label.")]
		public StringAlignment TextAlignment
		{
			get
			{
				return textAligment;
			}
			set
			{
				if (textAligment!=value)	
				{
					textAligment = value;
					this.OnElementStyleChanged(EventArgs.Empty);
				}
			}
		}
		
		/// <summary>
		/// The font of the label
		/// </summary>
		[Description("The font used display text in the Label")]
		public System.Drawing.Font Font
		{
			get
			{
				return font;
			}
			set
			{
				// Font does not overload ==, so this compares references. A new Font with
				// identical settings still counts as a change.
				if (font!=value)	
				{
					font = value;
					this.OnElementStyleChanged(EventArgs.Empty);
				}
			}
		}

#region SerializableDesigner

		/// <summary>
		/// This method indicates if the base structure for style should be serialized
		/// if background is visible, then it should be serialized
		/// otherwise now
		/// </summary>
		/// <returns>bool</returns>
		protected override bool ShouldSerializeBackgroundObject()
		{
			return visible;
		}

		private bool ShouldSerializeSize()
		{
			return visible;
		}

		private bool ShouldSerializeLocation()
		{
			// Location is persisted only for Position.Custom, and only while the label is visible.
			return visible && dockPosition.Equals(Position.Custom);
		}

		private bool ShouldSerializeFont()
		{
			return visible;
		}

		private bool ShouldSerializeDockPosition()
		{
			return visible;
		}

		private bool ShouldSerializeText()
		{
			return visible;
		}
		
		private bool ShouldSerializeTextAlignment()
		{
			// Center is left out because it matches DefaultValue and the constructor value.
			return visible && textAligment!=StringAlignment.Center;
		}
		
#endregion SerializableDesigner

		/// <summary>
		/// Raises ValueChanged with the arguments passed in. Property setters in this class raise
		/// other events instead.
		/// </summary>
		private void Value_Changed(EventArgs e)
		{
			if (ValueChanged!=null)
				ValueChanged(this,e);
		}

		private void LabelStyle_BackgroundChanged(object sender, EventArgs e)
		{
			Value_Changed(e);
		}

		#region IStyleSerializer Members

		/// <summary>
		/// This method generates a hashtable with the xml structure that the object with the data
		/// </summary>
		/// <returns>IDictionary</returns>
		public virtual IDictionary GenerateXmlStyle()
		{
			// Hashtable.Add throws on a duplicate key, so each key must be added only once.
			Hashtable st  = new Hashtable();
			st.Add("Name",this.XmlName);
			st.Add("Type",this.GetType());

			st.Add("DockPosition",DockPosition);
			// The colour is stored as an HTML colour string and read back with
			// ColorTranslator.FromHtml.
			st.Add("ForeColor",System.Drawing.ColorTranslator.ToHtml(this.ForeColor));
			st.Add("X",Location.X);
			st.Add("Y",Location.Y);
			st.Add("Width",Size.Width);
			st.Add("Height",Size.Height);
			st.Add("Text",this.Text);
			st.Add("TextAlignment",this.TextAlignment);
			st.Add("Visible",this.Visible);

			//Font
			if (this.Font!=null)
			{
				st.Add("Font-Name",Font.Name);
				st.Add("Font-Style",Font.Style);
				st.Add("Font-Size",Font.Size);
			}
			
			return st;
		}

		/// <summary>
		/// This method retrieves the structure with the xml values of the structure (when
		/// open a xml file).
		/// </summary>
		/// <param name="xmlDoc">The node of the legend structure</param>
		/// <returns>bool</returns>
        public virtual bool RetrieveXmlStyle(System.Xml.XmlNode xmlDoc)
		{
            // A missing element makes the indexer return null and the access throw, and the method
            // returns false. Properties assigned before the failure keep their new values.
            try
            {
                // DockPosition is applied before Size. Any resize it makes is then overwritten by
                // the stored Width and Height below.
                DockPosition = (Position)Position.Parse(typeof(Position), ((XmlNode)xmlDoc["DockPosition"]).InnerXml);

                this.ForeColor = System.Drawing.ColorTranslator.FromHtml(((XmlNode)xmlDoc["ForeColor"]).InnerXml);

                this.Text = ((System.Xml.XmlNode)xmlDoc["Text"]).InnerText;
                this.TextAlignment = (StringAlignment)StringAlignment.Parse(typeof(StringAlignment), ((XmlNode)xmlDoc["TextAlignment"]).InnerXml);
                this.Visible = bool.Parse(((XmlNode)xmlDoc["Visible"]).InnerXml);

                int X = int.Parse(((XmlNode)xmlDoc["X"]).InnerXml);
                int Y = int.Parse(((XmlNode)xmlDoc["Y"]).InnerXml);
                int Width = int.Parse(((XmlNode)xmlDoc["Width"]).InnerXml);
                int Height = int.Parse(((XmlNode)xmlDoc["Height"]).InnerXml);
                this.Location = new Point(X, Y);
                this.Size = new Size(Width, Height);

                //Font
                if (xmlDoc["Font-Name"] != null && ((XmlNode)xmlDoc["Font-Name"]).InnerXml.Length > 0)
                {
                    // The font is replaced only when Font-Name has text. An empty name keeps the
                    // current font.
                    string FontName = ((XmlNode)xmlDoc["Font-Name"]).InnerXml;
                    float FontSize = float.Parse(((XmlNode)xmlDoc["Font-Size"]).InnerXml);
                    FontStyle Font_Style = (FontStyle)FontStyle.Parse(typeof(FontStyle), ((XmlNode)xmlDoc["Font-Style"]).InnerXml);
                    this.Font = new Font(FontName, FontSize, Font_Style);
                }

                return true;
            }
            catch
            {
                return false;
            }
		}

		/// <summary>
		/// Represents the name of the XmlElement, the name of the object used for
		/// save all data in format XML.
		/// </summary>
		/// 
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string XmlName
		{
			get{return this.name;}
			set{this.name = value;}
		}

		/// <summary>
		/// Represents the nodes that should be ignored (for the XmlSaver and Serialization).
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object[] IgnoreNode
		{
			get{return this.ignoreNode;}
			set{this.ignoreNode = value;}
		}
		#endregion
	}
}
