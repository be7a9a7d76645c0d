/*
 * Combines an alpha value, a fill object and a border object into one serializable background that
 * can draw itself onto a Graphics. The webmode flag, set by the constructor or through
 * ISupportWebMode, picks between FillObject and FillObjectWeb for drawing, XML and designer
 * serialization, IsDraw and FillStyle propagation. Fill and border objects are created lazily on
 * first read and subscribed to their ValueChanged events. This class re-raises those events as its
 * own ValueChanged, alongside changes to its own properties. Each ApplyBackgroundStyle overload
 * fills first and then draws the border, so the border lands on top.
 */
using System;
using System.Xml;
using System.Drawing;
using System.ComponentModel;
using System.Collections;
using System.Drawing.Drawing2D;
using System.Windows.Forms.Design;
using System.Web.UI;
using Window = System.Windows.Forms;
using Valdezo.Glib.Design;
using Valdezo.Glib.Design.TypeConverters;
using Valdezo.Utils.Serialization;

namespace Valdezo.Elements.Background
{
	[TypeConverter(typeof(BackgroundStyleTypeConverter))]
	public class BackgroundStyle : IStyleSerializer,ISupportWebMode
	{
        #region var

        private byte alpha;
        private BackgroundBorder borderObj;
        private BackgroundFillObject fillObj;
        private BackgroundFillObjectWeb fillObjectWeb;
        private FillStyle fillStyle;
        private string name;
        /// <summary>
        /// Only stored and returned by IgnoreNode; nothing in this class reads it.
        /// </summary>
        private object[] ignorNode;
        /// <summary>
        /// Chooses which fill object is active; the parameterless constructor sets it to true.
        /// </summary>
        private bool webmode;
        #endregion
        #region Event

		[Category("Style")]
		[Description("Occurs when the Style Changed.")]
		public event EventHandler ValueChanged;

        #endregion
        #region Constructors
        public BackgroundStyle()
            :this(true)
        {
        }
        public BackgroundStyle(bool webmode)
        {
            this.webmode=webmode;
            // Starts fully opaque with a solid colour fill.
            alpha=255;
            fillStyle=FillStyle.Color;
        }
        #endregion

        #region InnerMethord
        /// <summary>
        /// Copies Alpha and the desktop fill and border state from the source; the web fill and
        /// XmlName are not copied. Any exception returns false and leaves whatever was already
        /// copied in place.
        /// </summary>
        public bool Clone(BackgroundStyle backgroundOjbect)
        {
            try
            {
                this.Alpha=backgroundOjbect.Alpha;
                this.FillObject.Clone(backgroundOjbect.FillObject);
                this.BorderObject.Clone(backgroundOjbect.BorderObject);
                return true;
            }
            catch 
            {
                return false;
            }
        }

        public System.Collections.IDictionary GenerateXmlStyle()
        {
            Hashtable styles=new Hashtable();
            // A null or empty XmlName falls back to the name 'BackgroundStyle'.
            if (XmlName!=null && XmlName.Length>0)
                styles.Add("Name",XmlName);
            else 
                styles.Add("Name","BackgroundStyle");
            styles.Add("Type",this.GetType());
            styles.Add("Alpha",Alpha);
            styles.Add("BorderObject",BorderObject.GenerateXmlStyle());
            styles.Add("FillStyle",this.FillStyle);
            // Both modes write under the same 'FillObject' key, so a stored style carries only the
            // active fill.
            if (webmode)
                styles.Add("FillObject",this.FillObjectWeb.GenerateXmlStyle());
            else 
                styles.Add("FillObject",this.FillObject.GenerateXmlStyle());

            return styles; 
        }

        public bool RetrieveXmlStyle(XmlNode xmlDoc)
        {
            try
            {
                // Reads Alpha, the border, FillStyle and then the fill object. FillStyle is set
                // before the fill is read because its setter pushes the value into the active
                // fill. A missing node, an Alpha outside 0 to 255, or an unknown FillStyle name
                // throws and returns false, keeping whatever was already read.
                this.Alpha=byte.Parse(((XmlNode)xmlDoc["Alpha"]).InnerXml);
                this.BorderObject.RetrieveXmlStyle (SerializeUtils.QueryXml(xmlDoc,BorderObject));
                this.FillStyle=(FillStyle)Enum.Parse(
                typeof(FillStyle),
                ((XmlNode)xmlDoc["FillStyle"]).InnerXml);
                if (webmode)
                    this.FillObjectWeb.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc,FillObjectWeb));
                else
                this.FillObject.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc,FillObject));
                return true;
            }
            catch
            {
                return false;
            }
        }


        #endregion

        #region Styles
		
        [
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
		public string XmlName
		{
			get
			{
				return name;
			}
			set
			{
				// Notifies only when the name actually changes.
				if(name != value)
				{
					name = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

        [
        Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public object[] IgnoreNode
        {
            get
            {
                return ignorNode;
            }
            set
            {
                ignorNode=value;
            }
        }

        #endregion
        #region Properties

        /// <summary>
        /// Switching mode only flips the flag. The next draw or serialization uses the other fill
        /// object in whatever state it already has.
        /// </summary>
        bool ISupportWebMode.WebMode
        {
            get
            {
                return webmode;
            }
            set
            {
                webmode=value;
            }
        }
        [
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		]
		public bool IsDraw
		{
			get
			{
                // Drawing is needed when the border is visible, the fill is not a plain colour, or
                // the active fill's back colour is not transparent. A Color fill with a
                // Transparent back colour and a hidden border gives false.
                if (webmode)
                return (this.BorderObject.Visible || (this.FillStyle != FillStyle.Color || this.FillObjectWeb.BackColor != Color.Transparent)); 
                else
                return (this.BorderObject.Visible || (this.FillStyle != FillStyle.Color || this.FillObject.BackColor != Color.Transparent)); 
			}
		}

		[
		NotifyParentProperty(true),
		Description("The alpha component. Valid values are 0 through 255."),
		DefaultValue((byte)255)
		]
		public byte Alpha
		{
			get
			{
				return alpha;
			}
			set
			{
				// Equal values skip the notification; the byte type limits the range to 0 through
				// 255.
				if(alpha != value)
				{
					alpha = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		[
		NotifyParentProperty(true),
		DefaultValue(FillStyle.Color)
		]
		public virtual FillStyle FillStyle
		{
			get
			{
				return fillStyle;
			}
			set
			{
				if(fillStyle != value)
				{
					fillStyle = value;
                    // Only the active fill object receives the new style. FillObjectWeb picks up
                    // the stored value when it is created or assigned.
                    if (webmode)
                    this.FillObjectWeb.FillStyle=value;
                    else
                    this.FillObject.FillStyle=value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
		]
		public virtual BackgroundFillObject FillObject
		{
			get
			{
				// Created and subscribed on first read, even after null was assigned, so the
				// getter never returns null.
				if(fillObj == null)
				{
					fillObj = new BackgroundFillObject();
					fillObj.ValueChanged += new EventHandler(this.Fill_Value_Changed);
				}
				return fillObj;
			}
			// An assigned object is subscribed in place of the old one, so its own changes raise an event here.
			set
			{
				if(fillObj != value)
				{
					if (fillObj != null) fillObj.ValueChanged -= new EventHandler(this.Fill_Value_Changed);
					fillObj = value;
					if (fillObj != null) fillObj.ValueChanged += new EventHandler(this.Fill_Value_Changed);
                    Value_Changed(EventArgs.Empty);
				}
			}
		}

		[
        Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public virtual BackgroundFillObjectWeb FillObjectWeb
		{
			get
			{
				if(fillObjectWeb == null)
				{
					fillObjectWeb = new BackgroundFillObjectWeb();
					fillObjectWeb.ValueChanged += new EventHandler(this.Fill_Value_Changed);
                    // Copies the stored fill style so a web fill created after FillStyle was set
                    // still matches it.
                    fillObjectWeb.FillStyle=fillStyle;
				}
				return fillObjectWeb;
			}
			set
			{
				if(fillObjectWeb != value)
				{
					if (fillObjectWeb != null) fillObjectWeb.ValueChanged -= new EventHandler(this.Fill_Value_Changed);
					fillObjectWeb = value;
					// The new object is subscribed and given the stored fill style before the
					// change is raised.
					fillObjectWeb.ValueChanged += new EventHandler(this.Fill_Value_Changed);
                    fillObjectWeb.FillStyle=fillStyle;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

        [NotifyParentProperty(true),
        PersistenceMode(PersistenceMode.InnerProperty), 
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
		]
		public virtual BackgroundBorder BorderObject
		{
			get
			{
				if(borderObj == null)
				{
					borderObj = new BackgroundBorder();
					borderObj.ValueChanged+= new EventHandler(this.Border_Value_Changed);
				}
				return borderObj;
			}
			set
			{
				if(borderObj != value)
				{
					// Unsubscribes the old border so its later changes no longer raise events
					// here. A null value is accepted, and the getter then creates a fresh border.
					if (borderObj != null) borderObj.ValueChanged -= new EventHandler(this.Border_Value_Changed);
					borderObj = value;                   
					if (borderObj != null) borderObj.ValueChanged += new EventHandler(this.Border_Value_Changed);
					Value_Changed(EventArgs.Empty);
				}
			}
		}
        #endregion

        #region Apply

        public void ApplyBackgroundStyle(Graphics g, RectangleF bound)
        {
            if (webmode)
            this.FillObjectWeb.ApplyBackground(g,Alpha,bound);
            else
            this.FillObject.ApplyBackground(g,Alpha,bound);
            // The border is drawn after the fill, on the rounded bound, so it sits over the fill's
            // edge.
            this.BorderObject.ApplyBorder(g,Alpha,Rectangle.Round(bound));
        }

        public void ApplyBackgroundStyle(Graphics g, GraphicsPath gp)
		{
            if (webmode)
            this.FillObjectWeb.ApplyBackground(g,Alpha,gp);
            else 
			this.FillObject.ApplyBackground(g,Alpha,gp);
			this.BorderObject.ApplyBorder(g,Alpha,gp);
		}

        public void ApplyBackgroundStyle(Graphics g, PointF[] polygon)
        {
            if (webmode)
            this.FillObjectWeb.ApplyBackground(g,Alpha,polygon);
            else
            this.FillObject.ApplyBackground(g,Alpha,polygon);
            this.BorderObject.ApplyBorder(g,Alpha,polygon);
        }


        #endregion
		
        #region Method

		/// <summary>
		/// Following the ShouldSerialize convention, designers persist Alpha only when it differs
		/// from the default 255.
		/// </summary>
		private bool ShouldSerializeAlpha()
		{
			return (alpha!=255);
		}

		/// <summary>
		/// Reads the stored fill style, which holds for both modes.
		/// </summary>
		private bool ShouldSerializeFillStyle()
		{
			return (this.fillStyle != FillStyle.Color);
		}

        /// <summary>
        /// Together with ShouldSerializeFillObject, this makes designers persist only the active
        /// mode's fill object.
        /// </summary>
        private bool ShouldSerializeFillObjectWeb()
        {
            return webmode;
        }

        private bool ShouldSerializeFillObject()
        {
            return !webmode;
        }

		protected void Value_Changed(EventArgs e)
		{
			// Raised with this style as the sender, not the child object that changed.
			if (ValueChanged != null) ValueChanged(this,e);
		}

		private void Border_Value_Changed(object sender, EventArgs e)
		{
			// Adopts the sender as the stored border before re-raising; this handler is attached
			// only to borders held by this class.
			borderObj = (BackgroundBorder)sender;
			this.Value_Changed(EventArgs.Empty);
		}

		private void Fill_Value_Changed(object sender, EventArgs e)
		{
			// A desktop fill sender is stored into fillObj; the web one is not.
			if (sender != fillObjectWeb) fillObj = (BackgroundFillObject)sender;
			this.Value_Changed(EventArgs.Empty);
		}

        #endregion
	}
}
