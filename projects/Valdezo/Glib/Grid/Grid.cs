/*
 * Base style for chart grid lines: alpha, color, line width, dash style and visibility. A grid
 * starts visible, solid, width 1 and dark gray at alpha 200. Visibility changes raise
 * VisibleChanged and the other settings raise StyleChanged, each only when the value actually
 * changes, so listeners can tell a show or hide apart from a restyle.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Design.UIEditors;

namespace  Valdezo.Glib.Grid
{
	/// <summary>
	/// Summary description for Grid.
	/// </summary>
	/// 
	#region Grid Class
	[Category("Grid Style"),
	TypeConverter(typeof(ExpandableObjectConverter)),
	DefaultProperty("Visible"),

		DefaultEvent("StyleChanged")
		]
	public abstract class Grid
	{
		#region Data Numbers
		private byte	alpha;
		private bool	visible;
		private Color   color;
		private int		thickness;
		private DashStyle dashStyle;

		#endregion
		#region Events
		// Declare the Events
		[Category("Behavior"),
		Description("Occurs when the visible of the axis was changed.")]
			public event EventHandler VisibleChanged;

		// Declare the Events
		[Category("Behavior"),
		Description("Occurs when type of the Axis Style has changed.")]
			public event EventHandler StyleChanged;
		#endregion

		#region Constructors

		protected Grid()
		{
			// These starting values match the DefaultValue attributes on the properties, so the
			// designer does not serialize values left at them.
			alpha = 200;
			this.color = System.Drawing.Color.DarkGray;
			thickness = 1;
			dashStyle = DashStyle.Solid;
			visible = true;
		}
		#endregion
		#region Accessors

		[Description("The alpha component value of this Grid Color structure."),
		NotifyParentProperty(true),
		DefaultValue(typeof(byte), "200")]
		public virtual byte Alpha
		{
			get { return alpha;}
			set 
			{
				if (alpha != value)
				{
					alpha = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		[DefaultValue(DashStyle.Solid), 
		NotifyParentProperty(true), 
		Editor(typeof(DashStyleEditor),
		typeof(System.Drawing.Design.UITypeEditor)),
		Description("The style used for dashed lines drawn with this Grid Appearance.")
		]
		public virtual DashStyle DashStyle
		{
			get {return dashStyle;}
			set 
			{
				// Assigning DashStyle.Custom is ignored: the current style stays and no event is
				// raised.
				if (dashStyle != value && value != DashStyle.Custom)
				{
					dashStyle = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		[DefaultValue(typeof(int), "1"),
		NotifyParentProperty(true),
		Description("The width of the Grid.")]
		public int Thickness
		{
			get {return thickness;}
			set 
			{
				// Any int is accepted, including zero and negative widths.
				if (thickness != value )
				{
					thickness = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}


		[NotifyParentProperty(true),
		DefaultValue(typeof(Color), "DarkGray"),
		Description("The color of the Grid.")]
		public virtual Color Color
		{
			get {return color;}
			set
			{
				// System.Drawing's Color equality also compares named state, so swapping Color.Red
				// for a red built from ARGB counts as a change and raises StyleChanged.
				if (color != value)
				{
					color = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		[Description("A value indicating whether the grid is displayed."),
		NotifyParentProperty(true),
		DefaultValue(true),
		RefreshProperties(RefreshProperties.Repaint)]
			public virtual bool Visible
		{
			get {return visible;}
			set
			{
				if (visible != value)
				{
					visible = value;
					OnVisibleChange(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region Protected Methods
		/// <summary>
		/// Virtual so a subclass can override it, unlike OnStyleChanged.
		/// </summary>
		protected virtual void OnVisibleChange(EventArgs e)
		{
			// Event will be null if there are no Subscribers
			if (VisibleChanged != null)
			{
				VisibleChanged(this, e);	// Raise the event
			}
		}
	
		protected void OnStyleChanged(EventArgs e)
		{
			// Event will be null if there are no Subscribers
			if (StyleChanged != null)
			{
				StyleChanged(this, e);	// Raise the event
			}
		}
		#endregion
	}

	#endregion
}
