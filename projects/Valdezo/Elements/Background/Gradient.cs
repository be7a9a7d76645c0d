/*
 * Holds the settings of one gradient fill (type, center, angle, border, start and stop
 * percentages, surround colors) and raises ValueChanged when a setter accepts a change. A setter
 * applies a value only when the current GradientType allows that setting and, for percentages,
 * when the value lies in 0..200. Rejected values are dropped without an error or event. Changing
 * GradientType runs DetectedType, which rewrites the dependent fields to that type's presets. The
 * internal webmode flag lifts every per-type check and keeps most values across type changes.
 */
namespace Valdezo.Elements.Background
{
	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Collections;
	using System.ComponentModel;

	using Valdezo.Glib.Design;
	using Valdezo.Utils.Serialization;
	using Valdezo.Utils.Debug;

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed partial class Gradient : IStyleSerializer
	{
		public static int test = 0;

		private GradientType					type = GradientType.Linear;

		private Point							center = new Point(50, 50);
		private int								angle = 0;
		private int								border = 0;

		private int								startValue = 0;
		private int								stopValue = 100;

		private Color[]							surroundColor;

		private string							name = "gradient";

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string XmlName
		{
			get{ return name;}
			set{ name = value;}
		}

		private object[]						ignorNode;

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object[] IgnoreNode
		{
			get{ return ignorNode;}
			set{ ignorNode = value;}
		}

		internal bool							webmode = false;

		/// <summary>
		/// EventHandler
		/// </summary>
		[Category("Style"), Description("Occurs when the Style Changed.")]
		public event EventHandler		ValueChanged;

		/// <summary>
		/// Constructor
		/// </summary>
		public Gradient():this(true)
		{
		}

		/// <summary>
		/// GradientType is copied first because the later setters validate against the current type
		/// and DetectedType resets fields. For example, a Radial source with Border 40 first resets
		/// border to 0, then Border = 40 is accepted. Any exception returns false and leaves the
		/// values already copied in place.
		/// </summary>
		public bool Clone(Gradient gradient)
		{
			try
			{
				GradientType = gradient.GradientType;
				Border = gradient.Border;
				Center = gradient.Center;
				Start = gradient.Start;
				Stop = gradient.Stop;
				Angle = gradient.Angle;

				return true;
			}
			catch
			{
				return false;
			}
		}

		#region for IStyleSerializer

		/// <summary>
		/// Builds a Hashtable of current values keyed by property name; "Type" holds this object's
		/// runtime Type, not the GradientType value.
		/// </summary>
		public IDictionary GenerateXmlStyle()
		{
			Hashtable property = new Hashtable();

			property.Add("Name", "Gradient");
			property.Add("Type", this.GetType());
			property.Add("Border", Border);
			property.Add("Center", Center);
			property.Add("Start", Start);
			property.Add("Stop", Stop);
			property.Add("Angle", Angle);

			return property;
		}

		/// <summary>
		/// Border, Start, Stop and Angle go through the setters in that order, so type and range
		/// checks still apply and out-of-range numbers are dropped. A missing child element gives
		/// null and throws, as does non-numeric text; either way the result is false, and values
		/// set before the failure stay applied.
		/// </summary>
		public bool RetrieveXmlStyle(System.Xml.XmlNode xmlDoc)
		{
			try
			{
				Border = Int32.Parse(xmlDoc["Border"].InnerXml);
				Start = Int32.Parse(xmlDoc["Start"].InnerXml);
				Stop = Int32.Parse(xmlDoc["Stop"].InnerXml);
				Angle = Int32.Parse(xmlDoc["Angle"].InnerXml);

				return true;
			}
			catch
			{
				return false;
			}
		}
	
		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets Inner Array.
		/// </summary>
		[NotifyParentProperty(true), DesignOnly(true)]
		public Color[] SurroundColors
		{
			get{ return surroundColor;}
			// The comparison is by reference. An array of equal length is reused and overwritten,
			// so the stored array is never the caller's own. A null value throws at value.Length,
			// so DetectedType clears the field directly instead.
			set
			{
				if(surroundColor != value)
				{
					if(surroundColor == null || surroundColor.Length != value.Length)
						surroundColor = new Color[value.Length];

					Array.Copy(value, surroundColor, value.Length);
					this.Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Gets or sets Gradient Center Point, used when Type is not Linear.
		/// Default Value is (50, 50), Percent 0 ~ 200
		/// </summary>
		[DefaultValue(typeof(Point),"50,50")]
		[NotifyParentProperty(true)]
		public Point Center
		{
			get{ return center;}
			set
			{
				// Both nested conditions must hold: the type allows a center (non-Linear, or
				// webmode), the point differs, and both coordinates are in 0..200. For example,
				// (250, 50) is ignored with no event.
				if(CheckCenterType() && center != value)
					if(CheckPercent(value.X) && CheckPercent(value.Y))
				{
					center = value;	
					this.Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Gets or sets Gradient angle. Default Value is 0
		/// </summary>
		[DefaultValue(0)]
		[NotifyParentProperty(true), Editor(typeof(Valdezo.Glib.Design.UIEditors.RadiusScrollUIEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public int Angle
		{
			get{ return angle; }
			set
			{
				// No range check: any int is accepted while the type is Linear or Star.
				if(CheckAngleType() && angle != value)
				{
					angle = value;	
					this.Value_Changed(EventArgs.Empty);
				}
			}
		}
		/// <summary>
		/// Get or Set Gradient Border, Percent
		/// 0 ~ 200
		/// </summary>
		[DefaultValue(0)]
		[NotifyParentProperty(true)]
		public int Border
		{
			get{ return border; }
			set
			{ 
				if(CheckBorderType() && border != value)
					if(CheckPercent(value))
				{
					border = value;
					this.Value_Changed(EventArgs.Empty);
				}
			}
		}
		/// <summary>
		/// Gets or sets Gradient start of Scale 
		/// 0 ~ 200 Percent
		/// </summary>
		[DefaultValue(0)]
		[NotifyParentProperty(true)]
		public int Start
		{
			get{ return startValue;}
			set
			{
				if(CheckStartType() && startValue != value)
					if(CheckPercent(value))
				{
					startValue = value;
					this.Value_Changed(EventArgs.Empty);
				}
			}
		}
		/// <summary>
		/// Gets or sets Gradient end of Scale. 
		/// 0 ~ 200 Percent
		/// </summary>
		[DefaultValue(100)]
		[NotifyParentProperty(true)]
		public int Stop
		{
			get{ return stopValue;}
			set
			{
				if(CheckStopType() && stopValue != value)
					if(CheckPercent(value))
				{
					stopValue = value;
					this.Value_Changed(EventArgs.Empty);
				}
			}
		}
		/// <summary>
		/// Gets or sets Gradient Type(Linear, Ellipsoid, Radial)
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Browsable(false)]
		public GradientType GradientType
		{
			get{ return type; }
			set
			{ 
				// DetectedType writes fields without events, so one ValueChanged follows. Square
				// and Star also pass through the SurroundColors setter, which raises one more
				// event before it.
				if(type != value)
				{
					type = value;
					this.DetectedType(value);
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		#endregion

		#region Private Method

		/// <summary>
		/// Inclusive range: 0 and 200 pass, -1 and 201 fail.
		/// </summary>
		private bool CheckPercent(int arg)
		{
			return (arg >= 0 && arg <= 200);
		}

		private bool CheckCenterType()
		{
			if(webmode) return true;

			return (type != GradientType.Linear);
		}

		private bool CheckAngleType()
		{
			if(webmode) return true;

			return (type == GradientType.Linear || type == GradientType.Star);
		}

		private bool CheckBorderType()
		{
			if(webmode) return true;

			return (type == GradientType.Ellipsoid || type == GradientType.Radial || type == GradientType.Star) 
				|| (type == GradientType.Quadratic);
		}

		private bool CheckStartType()
		{
			if(webmode) return true;

			return (type == GradientType.Linear || type == GradientType.Star);
		}

		private bool CheckStopType()
		{
			if(webmode) return true;

			return type != GradientType.Square && type != GradientType.Quadratic;
		}

		/// <summary>
		/// Writes backing fields directly, bypassing range checks and events except through the
		/// SurroundColors setter in the Square and Star helpers. A type not listed in the switch
		/// leaves every field unchanged.
		/// </summary>
		internal void DetectedType(GradientType type)
		{
			switch(type)
			{
				case GradientType.Star:
					MakeStarProperties();
					break;
		
				case GradientType.Quadratic:
					if(!webmode)
					{
						border = 95;
					}
					// Quadratic clears the colors even in webmode; only the 95 border preset
					// depends on webmode.
					surroundColor = null;
					break;

				case GradientType.Square:
					border = 0;
					MakeSquareProperties();
					break;

				case GradientType.Linear:
					if(!webmode)
					{
						startValue = 0;
						stopValue = 100;
						surroundColor = null;
					}
					break;

				case GradientType.Ellipsoid:
					if(!webmode)
					{
						border = 0;
						startValue = 0;
						stopValue = 150;
												
						surroundColor = null;
					}
					break;

				case GradientType.Radial:
					if(!webmode)
					{
						border = 0;
						startValue = 0;
						stopValue = 150;
						surroundColor = null;
					}
					break;
			}
		}

		internal void MakeSquareProperties()
		{
			// Alpha 255 makes each named color opaque. Assigning through the setter gives the
			// field its own copy and raises ValueChanged.
			Color[] surroundColor = new Color[]{
												   Color.FromArgb(255, Color.Black), 
												   Color.FromArgb(255, Color.Lime),
												   Color.FromArgb(255, Color.Blue),													
												   Color.FromArgb(255, Color.White)
											   };

			SurroundColors = surroundColor;
		}

		internal void MakeStarProperties()
		{
			Color[] surroundColor = new Color[]{
												   Color.FromArgb(255, Color.Black), 
												   Color.FromArgb(255, Color.Lime),
												   Color.FromArgb(255, Color.Blue),													
												   Color.FromArgb(255, Color.White),
												   Color.FromArgb(255, Color.Black), 
												   Color.FromArgb(255, Color.Lime),
												   Color.FromArgb(255, Color.Blue),													
												   Color.FromArgb(255, Color.White),
												   Color.FromArgb(255, Color.Black), 
												   Color.FromArgb(255, Color.Lime),
											   };
			SurroundColors = surroundColor;
			border = 70;

			// Coming from Linear's presets (0, 100), start becomes 30 and stop stays 100. With
			// (50, 40), start becomes 30 and stop stays 40.
			if(startValue == 0 || startValue >= stopValue)
				startValue = 30;
			if(stopValue <= startValue && stopValue > 70)
				stopValue = 70;
		}

		/// <summary>
		/// PropertyGrid에서 사용하는 function
		/// </summary>
		private bool ShouldSerializeType()
		{
			return (type != GradientType.Linear);
		}

		/// <summary>
		/// PropertyGrid에서 사용하는 function
		/// </summary>
		private bool ShouldSerializeSurroundColors()
		{
			// The designer finds this through the ShouldSerialize naming convention, so colors are
			// persisted only when an array exists.
			return (surroundColor != null);
		}

		private void Value_Changed(EventArgs e)
		{
			if(ValueChanged != null) ValueChanged(this, e);
		}

		#endregion
	}
}
