using System;
using System.Collections;
using System.Drawing;
using System.Xml;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Web.UI;
using Valdezo.Elements.Legend;
using Valdezo.Glib.Container.Layout;
using Valdezo.Utils.Serialization;

namespace Valdezo.Glib.Styles
{
	/// <summary>
	/// The style of the legend elements.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	[Category("Appearance")]
	[PersistenceMode(PersistenceMode.InnerProperty)]
	public class ValdezoLegendStyle : ElementStyle, IStyleSerializer
	{
		Position dockPosition;
		bool visible;
		StringAlignment alignment;
		Font font;
		Point location;
		Size size;
		LegendBorder border;
		bool customLegend;
		bool toolTip;
		string name;
		object[] ignoreNode;
		LegendItemCollection itemsCollection;
		LegendItemCollection customItemsCollection;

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
		/// Event that is raised when the style is is tooltip
		/// </summary>
		internal event EventHandler ToolTipActiveChanged;

		/// <summary>
		/// The constructor of default ValdezoLegendStyle class
		/// </summary>
		public ValdezoLegendStyle()
		{
			alignment = StringAlignment.Center;
			size = Size.Empty;
			border = LegendBorder.External;
			// The legend starts with a Tahoma 8 font, so the font keys are written unless Font is
			// set to null.
			font = new Font("Tahoma",8);
			location = Point.Empty;
		}

		#region Properties

		/// <summary>
		/// The collection of Legend items in standard Legend view.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		internal LegendItemCollection Items
		{
			get
			{
				if (itemsCollection==null)
					itemsCollection = new LegendItemCollection();
				return itemsCollection;
			}
			set{itemsCollection = value;}
		}

		/// <summary>
		/// The collection of the custom Legend items.
		/// </summary>
		[Description("The collection of  the custom legend items.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[NotifyParentProperty(true)]
		[PersistenceMode(PersistenceMode.InnerProperty)]
		public LegendItemCollection CustomItems
		{
			get
			{
				if (customItemsCollection == null)
				{
					customItemsCollection = new LegendItemCollection();
					// The handler is attached once, when the collection is created. CustomItems
					// has no setter, so the collection is never swapped and the handler stays
					// attached. Items has a setter and no handler, so its changes raise nothing
					// here.
					customItemsCollection.Changed += new EventHandler(CustomLegend_ItemChanged);
				}
				return customItemsCollection;
			}
		}
		
		/// <summary>
		/// Determines if the legend used the custom legend instead of standars legend.
		/// </summary>
		[Description("The Indicates that used the custom legend items.")]
		public bool CustomLegend
		{
			get{return customLegend;}
			set
			{
				if (customLegend!=value)
				{
					customLegend=value;
					if (value)
					{
						// One placeholder item is seeded when no custom items exist. Going through
						// CustomItems creates the collection with its Changed handler attached.
						// Turning the flag off keeps the items.
						if (customItemsCollection==null ||customItemsCollection.Count == 0 )
							CustomItems.Add(new LegendItem(LegendSymbol.Square,Color.DarkBlue,"Items#1"));
					}
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The border of the legend 
		/// </summary>
		[NotifyParentProperty(true)]
		[Description("The border of the legend.")]
		public LegendBorder Border
		{
			get{return border;}
			set
			{
				if (border!=value)	
				{
					border = value;
					// Choosing External forces the background border visible. Choosing another
					// border leaves the border visibility as it is.
					if (border == LegendBorder.External)
						if(!this.BackgroundObject.BorderObject.Visible)
							this.BackgroundObject.BorderObject.Visible = true;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The Size of the legend
		/// </summary>
		[NotifyParentProperty(true)]
		[Description("The height and width of the control.")]
		public Size Size
		{
			get
			{
				return size;
			}
			set
			{
				if (!size.Equals(value))	
				{
					size = value;
					if (SizeChanged!=null)
						SizeChanged(this,EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The location of the legend
		/// </summary>
		[Description("The coordinates of the upper-left corner of the control relative to the upper-left corner of its container.")]
		[NotifyParentProperty(true)]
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
		/// The Position of the Legend, the values for the construction of the charts
		/// </summary>
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Description("The docking position of the label")]
		public Position DockPosition
		{
			get{return dockPosition;}
			set
			{
				if (dockPosition!=value)	
				{
					// Resizing here only shrinks. Going from horizontal to vertical, only a legend
					// wider than tall becomes a square of its height. For example, 300x40 becomes
					// 40x40, while 30x100 is kept.
					if (((dockPosition == Position.Bottom )||( dockPosition == Position.Top))&&((value == Position.Left) ||( value == Position.Right)))
					{
						if (Size.Width>Size.Height)
						{
							int Width = size.Height;
							Size = new Size(Width,Width);
						}
					}
					else if (((dockPosition == Position.Left) ||( dockPosition == Position.Right))&&((value == Position.Top) ||( value == Position.Bottom)))
					{
						// Going from vertical to horizontal, only a legend taller than wide
						// becomes a square of its width. For example, 40x300 becomes 40x40.
						if (Size.Width<Size.Height)
						{
							int Height = size.Width;
							Size = new Size(Height,Height);		
						}
					}
					
					// The field is set after the resize, so SizeChanged handlers still see the old
					// dock position.
					dockPosition = value;
					if (DockPositionChanged!=null)
						DockPositionChanged(this,EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Visible or not visible
		/// </summary>
		[NotifyParentProperty(true)]
		[Description("Determines whether the Legend is visible or hidden.")]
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
					// Unlike the other settings, Visible raises only VisibleChanged and not
					// StyleChanged.
					if (VisibleChanged!=null)
						VisibleChanged(this,EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Shows or hides the tooltip of the legend
		/// </summary>
		[Description("Determines whether the Legend is show tooltip or disable.")]
		public bool ToolTip
		{
			get
			{
				return toolTip;
			}
			set
			{
				if (toolTip!=value)
				{
					toolTip = value;
					// ToolTipActiveChanged is internal, so only code in the same assembly can
					// subscribe.
					if (ToolTipActiveChanged!=null)
						ToolTipActiveChanged(this,EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The staring aligment of the text of the legend item
		/// </summary>
		[Description("Determines the position of the text within the Legend.")]
		[DefaultValue(StringAlignment.Center)]
		[NotifyParentProperty(true)]
		public StringAlignment Alignment
		{
			get
			{
				return alignment;
			}
			set
			{
				if (alignment!=value)	
				{
					alignment = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}
		
		/// <summary>
		/// The font of the legend
		/// </summary>
		[NotifyParentProperty(true)]
		[Description("The font used display text in the Legend item.")]
		public System.Drawing.Font Font
		{
			get
			{
				return font;
			}
			set
			{
				// Font compares by reference, so any new Font instance raises StyleChanged.
				if (font!=value)	
				{
					font = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}
		#endregion Properties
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

		private bool ShouldSerializeCustomItems()
		{
			// Custom items are persisted only while the legend is visible and CustomLegend is on.
			return visible && customLegend;
		}

		private bool ShouldSerializeToolTip()
		{
			return visible && toolTip;
		}

		private bool ShouldSerializeCustomLegend()
		{
			return visible && customLegend;
		}

		private bool ShouldSerializeSize()
		{
			return visible;
		}

		private bool ShouldSerializeLocation()
		{
			// Location is persisted only for Position.Custom while the legend is visible.
			return visible && dockPosition.Equals(Position.Custom);
		}

		private bool ShouldSerializeBorder()
		{
			// Border is persisted only when it differs from External, the constructor value.
			return visible &&  !border.Equals(LegendBorder.External);
		}

		private bool ShouldSerializeFont()
		{
			return visible;
		}

		private bool ShouldSerializeDockPosition()
		{
			return visible;
		}
		
		private bool ShouldSerializeAlignment()
		{
			return visible && alignment!=StringAlignment.Center;
		}
		
		#endregion SerializableDesigner

		/// <summary>
		/// Raises StyleChanged. Alignment, Border, Font, CustomLegend and changes to custom items
		/// all use this.
		/// </summary>
		private void Value_Changed(EventArgs e)
		{
			if (StyleChanged!=null) 
				StyleChanged(this,e);
		}

		private void LegendStyle_BackgroundChanged(object sender, EventArgs e)
		{
			Value_Changed(e);
		}

		private void CustomLegend_ItemChanged(object sender, EventArgs e)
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
			// Only the scalar settings below are stored. CustomLegend and CustomItems are not part
			// of this dictionary.
			Hashtable st  = new Hashtable();
			st.Add("Name",this.XmlName);
			st.Add("Type",this.GetType());
			st.Add("Alignment",Alignment);
			st.Add("Border",Border);
			st.Add("DockPosition",DockPosition);
			st.Add("ForeColor",System.Drawing.ColorTranslator.ToHtml(this.ForeColor));
			st.Add("X",Location.X);
			st.Add("Y",Location.Y);
			st.Add("Width",Size.Width);
			st.Add("Height",Size.Height);
			st.Add("ToolTip",this.ToolTip);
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
            // A missing or malformed element throws and the method returns false. Settings
            // assigned before the failure are not rolled back.
            try
            {
                // Border is applied before Visible. Loading External turns the background border
                // visible. DockPosition is applied before Size, so the stored Width and Height win
                // over any dock resize.
                this.Alignment = (StringAlignment)StringAlignment.Parse(typeof(StringAlignment), ((XmlNode)xmlDoc["Alignment"]).InnerXml);
                this.Border = (LegendBorder)LegendBorder.Parse(typeof(LegendBorder), ((XmlNode)xmlDoc["Border"]).InnerXml);
                DockPosition = (Position)Position.Parse(typeof(Position), ((XmlNode)xmlDoc["DockPosition"]).InnerXml);
                this.ForeColor = System.Drawing.ColorTranslator.FromHtml(((XmlNode)xmlDoc["ForeColor"]).InnerXml);
                this.ToolTip = bool.Parse(((XmlNode)xmlDoc["ToolTip"]).InnerXml);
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
