using System;
using System.Collections;
using System.Xml;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Resources;
using System.Web.UI;

using Valdezo.Glib;
using Valdezo.Elements.Background;
using Valdezo.Utils.TxtFormat;
using Valdezo.Utils.Serialization;
using Valdezo.Utils.Debug;
using Valdezo.Glib.Styles;
using Valdezo;

namespace Valdezo.Charts
{
	/// <summary>
	/// DataPointLabel style for datalabel
	/// we could set the datalabel color,font, alignment by datapoint style
	/// you could control any datapoint row, column, value, percent.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class DataPointLabelStyle : IStyleSerializer
	{
		private DataPointFormat datapointFormat;
    	private ValdezoContentAlignment align;
		private BackgroundStyle backgroundObject;
		private Color foreColor;
		private Font font;
		private bool visible;
		internal ArrayList styleItems;
		private DataPointStyleCollection styleCollection;

		// store the name of style
		private string name;
		private object[] ignoreNode = null;


		#region notification events
		public event EventHandler ValueChanged;
		public event EventHandler VisibleChanged;
		#endregion


		#region constructor
		/// <summary>
		/// Public constructor
		/// </summary>
		public DataPointLabelStyle():base()
		{
			// The type name is the default XmlName, so a fresh style serializes under its own
			// class name until XmlName is set.
			this.name = this.GetType().Name;
			this.foreColor = Color.Black;
			this.backgroundObject  = new BackgroundStyle();
			this.datapointFormat = new DataPointFormat();
			this.visible= false;
			this.styleItems = new ArrayList();

			// Matches the Font DefaultValue "Tahoma, 8", so the designer treats this font as
			// unchanged and does not persist it.
			this.font = new Font("Tahoma", 8f);

			// register the changing event	
			datapointFormat.ValueChanged+=new EventHandler(DataPoint_FormatChanged);
		}
		#endregion


		#region public methods
		/// <summary>
		/// Clone the properties from another datapointstyle
		/// </summary>
		/// <param name="datapointStyle"></param>
		/// <returns></returns>
		public bool Clone(DataPointLabelStyle datapointStyle)
		{
			try
			{
				// Items are appended, not replaced, so cloning into a style that already has
				// entries keeps the old ones ahead of the copied ones. The copied entries are the
				// same DataPointStyle instances, shared by both owners.
				if(datapointStyle.DataPointStyles.InnerArray.Count>0)
					this.DataPointStyles.AddRange((DataPointStyle[])datapointStyle.DataPointStyles.InnerArray.ToArray());
				// Each setter below raises ValueChanged only when the value differs, so a clone
				// from an identical style fires no events.
				this.ForeColor = datapointStyle.ForeColor;
				this.Font = datapointStyle.Font;
				this.Alignment = datapointStyle.Alignment;
				// Format is assigned by reference, so both styles then share one DataPointFormat
				// object.
				this.Format = datapointStyle.Format;
				this.Visible = datapointStyle.Visible;
				return true;
			}
			catch
			{
				// Any exception, for example a null argument, is reported as false, and properties
				// set before the failure stay changed.
				return false;
			}
		}	
		#endregion


		#region public properties
		/// <summary>
		/// Gets or sets a DataPointFormat object specifying the style of the datapoint and  
		/// how it is built.
		/// </summary>
		[NotifyParentProperty(true)]
		[Description("Datapoint Format specification.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public DataPointFormat Format
		{
			get
			{
				return 	this.datapointFormat;
			}
			set
			{
				if(this.datapointFormat!=null)
					this.datapointFormat.ValueChanged-=new EventHandler(DataPoint_FormatChanged);
				this.datapointFormat	= value;
				if(this.datapointFormat!=null)
					this.datapointFormat.ValueChanged+=new EventHandler(DataPoint_FormatChanged);
			}
		}


		/// <summary>
		/// Gets or sets a ValdezoContentAlignment specifying how to position text.
		/// </summary>
		[NotifyParentProperty(true)]
		[Description("Determines how text is aligned in at a datapoint.")]
		[DefaultValue(ValdezoContentAlignment.Auto)]
		public ValdezoContentAlignment Alignment
		{
			get
			{
				return  this.align;
			}
			set
			{	
				if(this.align!=value)
				{
					this.align = value;
					this.OnValueChanged();
				}
			}
		}


		/// <summary>
		/// Gets or set the <B>Color</B> of the text of datapoint
		/// </summary>
		[DefaultValue(typeof(Color),"Black")]
		[NotifyParentProperty(true)]
		[Description("The foreground color of the datapoint text.")]
		public Color ForeColor
		{
			get
			{
				return this.foreColor;
			}
			set
			{
				if(this.foreColor!=value)
				{
					this.foreColor = value;
					this.OnValueChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the <B>Font</B> of the text to be drawn of datapoint.
		/// </summary>
		[DefaultValue(typeof(Font),"Tahoma, 8")]
		[NotifyParentProperty(true)]
		[Description("The datapoint font style.")]
		public Font Font
		{
			get
			{
				
				return this.font;
			}
			set
			{
				if(this.font!=value)
				{
					this.font = value;
					this.OnValueChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether display datapoint or not.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(false)]
		[Description("A value indicating whether the datapoint is displayed.")]
		public bool Visible
		{
			get
			{
				return this.visible;
			}
			set
			{
				if(this.visible!=value)
				{
					this.visible = value;
					this.OnValueChanged();
					// VisibleChanged fires after ValueChanged, and only on a real change of the
					// flag.
					if (VisibleChanged != null)
						VisibleChanged(this, EventArgs.Empty);
				}
			}
		}


		/// <summary>
		/// Gets a collection of values representing the datapoints style as
		///  you desire to style a particular the datalabel of the datapoint
		/// </summary>
		[NotifyParentProperty(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[PersistenceMode(PersistenceMode.InnerProperty)]
		[Editor(typeof(System.ComponentModel.Design.CollectionEditor),
			 typeof(System.Drawing.Design.UITypeEditor))]
		public DataPointStyleCollection DataPointStyles
		{
			get
			{
				// Created lazily, but the items live in this style's styleItems list, so every
				// collection instance views the same list.
				if(this.styleCollection==null)
					this.styleCollection =CreateCollections();
				return this.styleCollection;
			}
		}
		/// <summary>
		/// Create the collection of datapointstyle
		/// </summary>
		/// <returns></returns>
		private DataPointStyleCollection CreateCollections()
		{
			return new DataPointStyleCollection(this);
		}
		/// <summary>
		///  The event handler of datapoint
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void DataPoint_FormatChanged(object sender, EventArgs e)
		{
			// The sender replaces the stored format, so the field follows whichever
			// DataPointFormat raised the event.
			datapointFormat = (DataPointFormat)sender;
			OnValueChanged();
		}		
		/// <summary>
		///  Fires the ValueChanged event.
		/// </summary>
		protected virtual void OnValueChanged()
		{
			if(ValueChanged!=null)
				ValueChanged(this,EventArgs.Empty);
		}	
		/// <summary>
		///  Fires the OnCollectionItemChanged event.
		/// </summary>
		public virtual void OnCollectionItemChanged(object sender, EventArgs e)
		{
			OnValueChanged();
		}		
		#endregion	


		#region private methods
		/// <summary>
		/// This method controls whether the style is serialized 
		///  by the design time serializer.
		/// </summary>
		/// <returns>Returns true if the label is visible</returns>
		private bool ShouldSerializeFormat()
		{				
			// The format is persisted by the designer only while labels are visible; a hidden
			// label's format falls back to its default on reload.
			return this.visible;
		}
		#endregion	


		#region IStyleSerializer Members
		public virtual IDictionary GenerateXmlStyle()
		{
			Hashtable h = new Hashtable();
			
			// Keys here must match the element names RetrieveXmlStyle reads back, with Font-Name,
			// Font-Style and Font-Size written only when Font is not null.
			h.Add("Name", this.XmlName);
			h.Add("Type", this.GetType());
			h.Add("Alignment", this.Alignment);
			// Stored as an HTML colour string so ColorTranslator.FromHtml can restore it.
			h.Add("ForeColor", ColorTranslator.ToHtml(this.ForeColor));
			h.Add("Visible",this.Visible);
			h.Add("Format-Column",this.Format.Column);
			h.Add("Format-Label",this.Format.Label);
			h.Add("Format-Percent",this.Format.Percent);
			h.Add("Format-Row",this.Format.Row);
			h.Add("Format-Value",this.Format.Value);    

			if (this.Font!=null)
			{
				h.Add("Font-Name",this.Font.Name);
				h.Add("Font-Style",this.Font.Style);
				h.Add("Font-Size",this.Font.Size);
			}
			return h;
		}

		public virtual bool RetrieveXmlStyle(XmlNode xmlDoc)
		{
			try
			{
				// A missing element makes the indexer return null and throws; the catch turns that
				// into false, leaving fields already read applied.
				this.ForeColor = ColorTranslator.FromHtml(xmlDoc["ForeColor"].InnerXml);
				this.Alignment = (ValdezoContentAlignment)Enum.Parse(typeof(ValdezoContentAlignment), xmlDoc["Alignment"].InnerXml);						
				this.Visible = bool.Parse(xmlDoc["Visible"].InnerXml);	
				this.Format.Column = bool.Parse(xmlDoc["Format-Column"].InnerXml);	
				this.Format.Label = bool.Parse(xmlDoc["Format-Label"].InnerXml);	
				this.Format.Percent = bool.Parse(xmlDoc["Format-Percent"].InnerXml);	
				this.Format.Row = bool.Parse(xmlDoc["Format-Row"].InnerXml);	
				this.Format.Value = bool.Parse(xmlDoc["Format-Value"].InnerXml);	
				// An empty Font-Name keeps the current font, and Font-Size and Font-Style are then
				// not read.
				if(xmlDoc["Font-Name"] != null && xmlDoc["Font-Name"].InnerXml.Length>0)
				{
					string fontName=xmlDoc["Font-Name"].InnerXml;
					float fontSize = float.Parse(xmlDoc["Font-Size"].InnerXml);	
					FontStyle fontStyle = (FontStyle)Enum.Parse(typeof(FontStyle),xmlDoc["Font-Style"].InnerXml);
					this.Font = new Font(fontName,fontSize,fontStyle);
				}
				return true;
			}
			catch
			{
				return false;
			}

		}
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string XmlName
		{
			get
			{
				return name;
			}
			set
			{
				this.name = value;
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public object[] IgnoreNode
		{
			get
			{
				return ignoreNode;
			}
			set
			{
				ignoreNode = value;
			}
		}


		#endregion
	}
}
