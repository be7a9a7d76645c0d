using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Windows.Forms.Design;
using System.Xml;
using System.Collections.Generic;

using Valdezo.Glib.Design.UIEditors;
using Valdezo.Utils.Serialization;
using Valdezo.Utils.Debug;

namespace Valdezo.Elements.Background
{
	/// <summary>
	/// Border drawn around a background.
	/// </summary>
	
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class BackgroundBorder : IStyleSerializer
	{
		//local variables
		DashStyle dashStyle;
		string name;
		object[] ignorNode;
		int width;
		Color color;
		bool visible;
		/// <summary>
		/// Gets/Sets current instance to another instance
		/// </summary>
		/// <param name="backgroundBorder">The new instance</param>
		/// <returns>True if the process success</returns>
		public bool Clone( BackgroundBorder backgroundBorder)
		{
			try
			{
				// Each assignment goes through the property setters, so ValueChanged fires once
				// per property that actually changes. XmlName and IgnoreNode are not copied. A
				// null argument throws inside the try and yields false.
				this.BorderWidth = backgroundBorder.BorderWidth;
				this.Color = backgroundBorder.Color;
				this.DashStyle = backgroundBorder.DashStyle;
				this.Visible = backgroundBorder.Visible;
				return true;
			}
			catch
			{
				return false;
			}
		}
		/// <summary>
		/// Fires when the Style Changed
		/// </summary>
        [Description("Occurs when the Style Changed.")]
		[Category("Style")]
		public event EventHandler ValueChanged;
		/// <summary>
		/// Create an instance of BackgroundBorder
		/// </summary>
		public BackgroundBorder()
		{
			// These match the DefaultValue attributes. visible starts false and dashStyle starts
			// at its zero value, Solid, which matches theirs too.
			color = Color.DarkCyan;
			width = 1;
		}

		#region IStyleSerializer Members
		/// <summary>
		/// Generates a style dictionary from current state of Object
		/// </summary>
		/// <returns>New style dictionary</returns>
		public IDictionary GenerateXmlStyle()
		{
			Hashtable nform = new Hashtable();
			// These keys mirror the elements RetrieveXmlStyle reads. Color is written as an HTML
			// string so that ColorTranslator.FromHtml can read it back. Name and Type are not read
			// back.
			nform.Add("Name", "BackgroundBorder");
			nform.Add("Type",this.GetType());
			nform.Add("BorderWidth", this.BorderWidth);
			nform.Add("Color",System.Drawing.ColorTranslator.ToHtml(this.Color));
			nform.Add("DashStyle", this.DashStyle);
			nform.Add("Visible",this.Visible);
			return nform;
		}
		/// <summary>
		/// Retrieves Xml style node 
		/// </summary>
		/// <param name="xmlDoc">Style node</param>
		/// <returns>true if the process success</returns>
		public bool RetrieveXmlStyle(XmlNode xmlDoc)
		{
			try
			{
				// A missing element makes the indexer return null and the parse fail, which yields
				// false. Properties assigned before the failure keep their new values and have
				// already raised ValueChanged.
				this.BorderWidth = int.Parse(xmlDoc["BorderWidth"].InnerXml);
				this.Visible = bool.Parse(xmlDoc["Visible"].InnerXml);
				this.Color = System.Drawing.ColorTranslator.FromHtml(xmlDoc["Color"].InnerXml);
				this.DashStyle = (DashStyle)Enum.Parse(typeof(DashStyle),xmlDoc["DashStyle"].InnerXml);
				return true;
			}
			catch
			{
				return false;
			}
		}
		/// <summary>
		/// Gets/Sets the XmlName for this object
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public string XmlName
		{
			get { return this.name; }
			set { this.name = value; }
		}
		/// <summary>
		/// Gets/Sets the ignore filter, nodes with the matching these attributes 
		/// will not be serialized
		/// </summary>
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable(false)]
		public System.Object[] IgnoreNode
		{
			get { return this.ignorNode; }
			set { this.ignorNode = value; }
		}
		#endregion
		#region Properties Get / Set
		/// <summary>
		/// Gets/Sets the border color of this control.
		/// </summary>
        [Description("The border color of this control.")]
		[DefaultValue(typeof( System.Drawing.Color),"DarkCyan")]
		[NotifyParentProperty(true)]
		public System.Drawing.Color Color
		{
			set 
			{ 
				// The event fires only on a real change, so setting the same value raises nothing.
				if (color!=value ) 
				{
					color = value; 
					Value_Changed( EventArgs.Empty);
				}
			}
			get { return color;}
		}
		/// <summary>
		///Gets/Sets the flag indicating whether the border is displayed.
		/// </summary>
		[Description("Indicating whether the border is displayed.")]
		[DefaultValue(false)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[NotifyParentProperty(true)]
		public bool Visible
		{
			set 
			{ 
				if (visible!=value ) 
				{
					visible = value;
					Value_Changed( EventArgs.Empty);
				}
			}
			get { return visible;}
		}
		/// <summary>
		/// Gets/Sets a value indicating the border width of this control.
		/// </summary>
        [Description("The border width of this control.")]
		[DefaultValue(1)]
		[NotifyParentProperty(true)]
		public int BorderWidth
		{
			set 
			{
				if ( width !=value )
				{
					width = value; 
					Value_Changed( EventArgs.Empty);
				}
			}
			get {return width;}
		}
		/// <summary>
		/// Gets/Sets the style used for dashed lines drawn with this border object.
		/// </summary>
        [Description("the style used for dashed lines drawn with this border object.")]
		[DefaultValue(DashStyle.Solid)]
		[Editor(typeof(DashStyleEditor),typeof(UITypeEditor))]
		[NotifyParentProperty(true)]
		public DashStyle DashStyle
		{
			get {return dashStyle;}
			set 
			{
				// Custom is ignored and the previous style is kept, because a Custom pen needs a
				// DashPattern that this class never supplies.
				if (dashStyle!=value && value!=DashStyle.Custom)
				{
					dashStyle=value;
					Value_Changed( EventArgs.Empty);
				}
			}
		}
		#endregion
        #region "Should Serialize..."
		private bool ShouldSerializeColor()
		{
			// The designer finds these methods by name. A hidden border never persists its color,
			// width or dash style.
			return (visible && color != Color.DarkCyan);
		}

		private bool ShouldSerializeBorderWidth()
		{
			return (visible && width != 1);
		}

		private bool ShouldSerializeDashStyle()
		{
			return (visible && dashStyle != DashStyle.Solid);
		}
		#endregion
		/// <summary>
		/// Gets a pen to be drawed
		/// </summary>
		/// <param name="pcolor">the pen color</param>
		/// <returns>the Pen object</returns>
		public Pen GetBorderPen( Color pcolor )
		{
			// The caller owns the returned pen and must dispose it. The width is converted to
			// float, so width 1 draws a one-pixel line.
			Pen p = new Pen(pcolor, (float) width);
			p.DashStyle = this.dashStyle;
			return p;
		}
		/// <summary>
		/// Applies the border to a surface
		/// </summary>
		/// <param name="g">the graphics area</param>
		/// <param name="alpha">the alpha used for transparency</param>
		/// <param name="bound">the bounding rectangle</param>
        public void ApplyBorder(Graphics g, byte alpha, Rectangle bound)
		{
			if (!visible ) { return;}
			try
			{
				// The alpha argument replaces the stored color's own alpha, so alpha 0 draws an
				// invisible line.
				using (Pen pen = this.GetBorderPen(Color.FromArgb((int)alpha,this.color)))
				{
					g.DrawRectangle( pen , bound );
				}
				// The pen is disposed even when the draw throws. The exception is logged and not
				// propagated.
			}
			catch
			{
				MDebug.Log("Can't Get Pen From Border Background",MDebug.Level.Red);					
			}
		}
		/// <summary>
		/// Applies the border to a surface
		/// </summary>
		/// <param name="g">the graphics area</param>
		/// <param name="alpha">the alpha used for transparency</param>
		/// <param name="pts">the point array shape</param>
		public void ApplyBorder(Graphics g, byte alpha, PointF[] pts)
		{
			if (!visible ) { return;}
			try
			{
				using (Pen pen = this.GetBorderPen(Color.FromArgb((int)alpha,this.color)))
				{
					// DrawLines needs at least two points. Fewer points throw, and the exception is
					// caught and logged.
					g.DrawLines(pen,pts );
				}
			}
			catch
			{
				MDebug.Log("Can't Get Pen From Border Background",MDebug.Level.Red);					
			}			
		}
		/// <summary>
		/// Applies the border to a surface
		/// </summary>
		/// <param name="g">the graphics area</param>
		/// <param name="alpha">the alpha used for transparency</param>
		/// <param name="gp">the graphics path shape</param>
		public void ApplyBorder(Graphics g, byte alpha, System.Drawing.Drawing2D.GraphicsPath gp)
		{
			if (!visible ) { return;}
			try
			{
				using (Pen pen = this.GetBorderPen(Color.FromArgb((int)alpha,this.color)))
				{
					// A null path throws, and the exception is caught and logged.
					g.DrawPath(pen, gp );
				}
			}
			catch
			{
				MDebug.Log("Can't Get Pen From Border Background",MDebug.Level.Red);					
			}
		}

		private void Value_Changed(EventArgs e)
		{
			// Handlers run synchronously on the thread that called the setter.
			if (this.ValueChanged !=null)
				this.ValueChanged(this,e);
		}
	}
}
