using System;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Runtime.CompilerServices;

using Valdezo.Elements.Background;

namespace Valdezo.Glib.Styles
{
	/// <summary>
	/// This class allows you to set the background image and color, palette, and font suited to your chart.
	/// </summary>
	public abstract class ElementStyle
	{
		private ColorPalette colorPalette;
		private Palette enumColorPalette;
		private System.Drawing.Color backColor;
		private System.Drawing.Color foreColor;
		private System.Drawing.Image image;

		private BackgroundStyle backObj;

		private EventHandler em;
		/// <summary>
		/// StyleChanged: It transfers all of the property Value Changed events to the BaseChart.
		/// </summary>
		public System.EventHandler StyleChanged;

		/// <summary>
		/// PaletteChanged Event: Raised when the chart palette changes.
		/// </summary>
		public event EventHandler PaletteChanged
		{
			// Synchronized locks the instance during add and remove, so concurrent subscribers
			// cannot lose each other's handlers from the delegate chain.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				em += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				em -= value;
			}
		}

		/// <summary>
		/// Constructor for the element style.
		/// </summary>
		public ElementStyle()
		{
			// The constructor starts on the default palette; the enum field keeps its zero value,
			// which the setter compares against to decide whether a scheme change is needed.
			colorPalette = new DefaultPalette();
			colorPalette.ValueChanged += new EventHandler(Palette_Changed);
			foreColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ControlText);
			backColor = System.Drawing.Color.Transparent;
		}
		/// <summary>
		/// Constructor that accepts Background Image, and Background, and Foreground Color.
		/// </summary>
		/// <param name="image">The Background Image.</param>
		/// <param name="bkColor">The background color.</param>
		/// <param name="fgColor">The foreground color.</param>
		public ElementStyle(System.Drawing.Image image,System.Drawing.Color bkColor,System.Drawing.Color fgColor) : this()
		{
			// Colours are set through the properties so the background fill receives the back
			// colour as well; the image argument is not stored.
			this.BackColor = bkColor;
			this.ForeColor = fgColor;
		}

		#region Properties

		/// <summary>
		/// ColorPalette property determines the color of the element.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(false)]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public virtual ColorPalette ColorPalette 
		{
			get	
			{ 
				return colorPalette;
			}
			set
			{ 
				// Assigning the same palette instance raises no event; comparison is by reference
				// unless ColorPalette defines equality.
				if (colorPalette != value) 
				{ 
					colorPalette = value;
					if(this.StyleChanged != null)
						this.StyleChanged(this, System.EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// ColorPalette property determines the color of the element.
		/// </summary>
		[RefreshPropertiesAttribute(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DefaultValueAttribute(Palette.Default)]
		[Browsable(false)]
		public virtual Palette ChartPalette
		{
			get	{ return enumColorPalette; }
			set
			{ 
				if (enumColorPalette != value) 
				{ 
					enumColorPalette = value;

					// Alpha and Wireframe are read from the outgoing palette before the switch
					// replaces it, then copied onto the new one, so changing the scheme keeps the
					// user's transparency and wireframe settings.
					byte alpha = this.colorPalette.Alpha;
					bool wire = this.colorPalette.Wireframe;

					switch (enumColorPalette)
					{
						case Palette.Forest:
							// Each assignment goes through the ColorPalette setter, which raises
							// StyleChanged once the new instance differs from the old one.
							this.ColorPalette = new ForestPalette();
							break;
						case Palette.MultiColor:
							this.ColorPalette = new MultiColorPalette();
							break;
						case Palette.Dull:
							this.ColorPalette = new DullPalette();
							break;
						case Palette.Ocean:
							this.ColorPalette = new OceanPalette();
							break;
						case Palette.Pastel:
							this.ColorPalette = new PastelPalette();
							break;
						case Palette.Surface:
							this.ColorPalette = new SurfacePalette();
							break;
						case Palette.Custom:
							// An existing CustomPalette is kept as is, so re-selecting Custom
							// never discards colours the user already edited.
							if (this.ColorPalette.GetType() != typeof(CustomPalette))
							{
								// The current colours are captured before the replacement, so
								// switching to Custom starts from the scheme that was showing
								// rather than an empty colour list.
								System.Drawing.Color[] pal = this.colorPalette.Palettes;
								this.ColorPalette = new CustomPalette();
								((CustomPalette)this.ColorPalette).Palettes = pal;
							}
							this.ColorPalette.UseCustomPalette +=new EventHandler(ElementStyle_UseCustomPalette);
							break;
						default:
							this.ColorPalette = new DefaultPalette();
							break;
					}

					this.colorPalette.Alpha = alpha;
					this.colorPalette.Wireframe = wire;

					// The subscription is made on whichever palette is now current, so later edits
					// inside the palette reach the chart through Palette_Changed.
					this.colorPalette.ValueChanged += new EventHandler(Palette_Changed);
					// PaletteChanged is raised only after Alpha, Wireframe and the subscription
					// are applied, so handlers see the finished palette.
					if(this.em != null)
						this.em(this, System.EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Background property determines the background color of the chart.
		/// </summary>
		[Browsable(false)]
		[Description("The background color used to display text and graphics in the chart.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual System.Drawing.Color BackColor 
		{
			get	
			{ 
				return backColor;
			}
			set
			{ 
				if (backColor != value) 
				{ 
					backColor = value;
					// Reading BackgroundObject creates the background on first use, so this line
					// never sees a null background and the fill colour stays in step with
					// BackColor.
					this.BackgroundObject.FillObject.BackColor = value;
					if(this.StyleChanged != null)
						this.StyleChanged(this, new EventArgs());
				}
			}
		}

		/// <summary>
		/// Foreground property determines the foreground color of the chart.
		/// </summary>
		[Description("The forground color used to display text and graphics in the chart.")]
		[NotifyParentProperty(true)]
		[DefaultValue(typeof(System.Drawing.Color), "ControlText")]
		public virtual System.Drawing.Color ForeColor 
		{
			get	
			{ 
				return foreColor;
			}
			set
			{ 
				if (foreColor != value) 
				{ 
					foreColor = value;
					if(this.StyleChanged != null)
						this.StyleChanged(this, System.EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// BackgroundObject property determines the appearance of the background.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[NotifyParentProperty(true)]
		public virtual BackgroundStyle BackgroundObject
		{
			get	
			{
				// The background is created lazily and hooked to
				// ElementStyle_BackgroundValueChanged here, so a style built without touching
				// the background still has one the first time it is read.
				if (backObj == null)
				{
					this.backObj = new BackgroundStyle(false);
					this.backObj.ValueChanged +=new EventHandler(ElementStyle_BackgroundValueChanged);
				}
				return backObj;
			}
			set
			{
				if (this.backObj != value)
				{
					// A background assigned through this setter is hooked to
					// ElementStyle_BackgroundValueChanged here, like the one created in the
					// getter.
					if (this.backObj != null)
						this.backObj.ValueChanged -= new EventHandler(ElementStyle_BackgroundValueChanged);
					this.backObj = value;
					if (this.backObj != null)
						this.backObj.ValueChanged += new EventHandler(ElementStyle_BackgroundValueChanged);
					if(this.StyleChanged != null)
						this.StyleChanged(this, System.EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Evaluates the Background Object and serializes it accordingly.
		/// </summary>
		/// <returns></returns>
		protected virtual bool ShouldSerializeBackgroundObject()
		{
			return true;
		}
		/// <summary>
		/// Evaluates the ForeColor property and serializes it accordingly.
		/// </summary>
		/// <returns></returns>
		private bool ShouldSerializeForeColor()
		{
			// ForeColor is written to designer code only when it differs from ControlText, the
			// value the constructor sets and DefaultValue declares.
			return (foreColor != System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ControlText));
		}
		/// <summary>
		/// Evaluates the ChartPalette property and serializes it accordingly.
		/// </summary>
		/// <returns>True, if the value is not equal to the Default.</returns>
		private bool ShouldSerializePalette()
		{
			// Only a non-default scheme is written, matching the DefaultValue declared on
			// ChartPalette.
			return (enumColorPalette != Palette.Default);
		}
		/// <summary>
		/// Evaluates the ChartPalette property and serializes it accordingly. Checks for Palette.Custom.
		/// </summary>
		/// <returns>True, if the value is equal to the Custom Palette.</returns>
		private bool ShouldSerializeCustomColor()
		{
			return(enumColorPalette == Palette.Custom);
		}

		#endregion

		/// <summary>
		/// This function is executed during the ElementStyle_Palette.UseCustomPalette event.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event data arguments.</param>
		protected virtual void ElementStyle_UseCustomPalette(object sender, EventArgs e)
		{
			// A custom palette's UseCustomPalette event is forwarded as PaletteChanged, so the
			// chart hears about it in the same way as a scheme switch.
			if(this.em != null)
				this.em(this, EventArgs.Empty);
		}

		/// <summary>
		/// This function is executed during the Palette.Value_Changed event.
		/// Provided to transfer these events to the Window application component.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event data arguments.</param>
		protected virtual void Palette_Changed(object sender, System.EventArgs e)
		{
			if(this.StyleChanged != null)
				this.StyleChanged(this, System.EventArgs.Empty);
		}

		/// <summary>
		/// This function is executed during the ElementStyle_Background.ValueChanged event.
		/// Provided to transfer these events to the Window application component.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event data arguments.</param>
		protected virtual void ElementStyle_BackgroundValueChanged(object sender, EventArgs e)
		{
			if(this.StyleChanged != null)
				this.StyleChanged(this, System.EventArgs.Empty);
		}

		/// <summary>
		/// This function is executed during the ElementStyle.ValueChanged event.
		/// </summary>
		/// <param name="e">The event data arguments.</param>
		protected virtual void OnElementStyleChanged(EventArgs e)
		{
			if(this.StyleChanged != null)
				this.StyleChanged(this, System.EventArgs.Empty);
		}
	}
}
