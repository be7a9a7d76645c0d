/*
 * Lays out and draws one extra chart axis: its line, tick marks, labels, title, and plain or 3-D
 * major and minor grids, along either a horizontal or a vertical direction. SetDataBound stores
 * the data rectangle and derives XUnitScale, and MapValue later turns values into coordinates
 * along that rectangle. PreRenderInfo builds the labels through GenerateLabel, measures them,
 * picks an anti-overlap layout, stores it in SpaceInfo and, on a log scale, stores logMin and
 * logMax. The label drawing methods read SpaceInfo and the Bound rectangle, so both must be set
 * before they run. GenerateLabel picks a label builder fresh on every call and shares one lazily
 * created ScaleManager with OnScaleTypeChanged, and most public setters raise OnStyleChanged only
 * when the value actually changes.
 */
#region Using directives

using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Drawing.Text;
using System.Windows.Forms;

using Valdezo.Glib.Container.Layout;
using Valdezo.Glib.Grid;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Design.TypeConverters;
using Valdezo.Glib.Axis;
using Valdezo.Utils.Debug;
using Valdezo.Glib.Axis.Label;

using Valdezo.Elements.Background;

#endregion

namespace Valdezo
{
	[TypeConverter(typeof(AdditionalAxisConverter))]
	public partial class AdditionalAxis : XYAxisStyle
	{
		/// <summary>
		/// The defaults give a vertical axis with value labels and a one-day date step. XUnitScale
		/// starts at 1, so MapValue's 1/XUnitScale shift is finite even before any data bound has
		/// been set.
		/// </summary>
		public AdditionalAxis()
		{
			this.stringLabelType = StringLabelTypes.Default;
			this.xUnitScale = 1d;
			this.AxisType = AxisTypes.Vertical;
			this.labelType = AxisLabelTypes.ValueLabel;
			this.dateTimeIncrease = Valdezo.Glib.Axis.Label.DefaultDateTimeIncrease.Days;
		}

		#region Properties

		/// <summary>
		/// Assigning the value it already holds raises no style change. GenerateLabel copies this
		/// value into ScaleInfo.InitValue whenever it builds date-time labels.
		/// </summary>
		[NotifyParentProperty(true),
		Category("Scale"),
		Description("The start date and time that used to auto increment "
			+ "in the axis label(DateTime LabelType Only).")]
		public virtual System.DateTime StartDateTime
		{
			get { return this.startDateTime; }

			set
			{
				if(this.startDateTime != value) 
				{
					this.startDateTime = value;
					this.OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// This value goes to DateTimeLabelBuilder together with CustomTimeSpan. The DefaultValue
		/// attribute matches the Days value set in the constructor, so the designer does not
		/// serialize the default.
		/// </summary>
		[NotifyParentProperty(true),
		Category("Scale"),
		Description("The value that represent the value used to increasing "
			+ "with StartDateTime Property(DateTime LabelType Only)."),
		DefaultValue(DefaultDateTimeIncrease.Days)]
		public virtual DefaultDateTimeIncrease DateTimeIncrease
		{
			get { return this.dateTimeIncrease; }

			set
			{
				if(this.dateTimeIncrease != value) 
				{
					this.dateTimeIncrease = value;
					this.OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The backing field is never set in the constructor, so it starts at TimeSpan zero, which
		/// matches the declared designer default of 00:00:00.
		/// </summary>
		[NotifyParentProperty(true),
		Category("Scale"),
		Description("Determines the TimeSpan struct that used for custom increase "
			+ "interval(DateTime LabelType Only)."),
		DefaultValue(typeof(TimeSpan),"00:00:00")]
		public virtual TimeSpan CustomTimeSpan
		{
			get { return this.timeSpan; }

			set
			{
				if(this.timeSpan != value) 
				{
					this.timeSpan = value;
					this.OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The override only adds designer attributes; the value is read from and stored in the
		/// base class. ReadOnly(false) keeps it editable in a property grid.
		/// </summary>
		[NotifyParentProperty(true),
		Description("The name of the axis."),
		ReadOnly(false)]
		public override string Name
		{
			get { return base.Name; }

			set { base.Name = value; }
		}

		/// <summary>
		/// The axis type decides Side, which dimension of the data bound SetDataBound and
		/// OnScaleChanged divide by, and whether the grids draw vertical or horizontal lines.
		/// </summary>
		[NotifyParentProperty(true),
		Description("The type of the axis."),
		ReadOnly(false)]
		public override AxisTypes AxisType
		{
			get { return base.AxisType; }
			set { base.AxisType = value; }
		}

		/// <summary>
		/// The property is hidden from the designer and from serialization. The getter returns a
		/// fixed false and the setter discards its value, so every Inverted test in the grid code
		/// takes the non-inverted branch.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public override bool Inverted
		{
			get { return false; }

			set
			{
			}
		}

		/// <summary>
		/// The label type drives two things. GenerateLabel's switch uses it to pick a builder, and
		/// MapValue applies the log mapping only for ValueLabel, while other types get the
		/// FitBorder shift instead.
		/// </summary>
		[NotifyParentProperty(true),
		Category("Appearance"),
		Description("The additional axis label type."),
		DefaultValue(AxisLabelTypes.ValueLabel)]
		public AxisLabelTypes LabelType
		{
			get { return this.labelType; }

			set
			{
				if(this.labelType != value)
				{
					this.labelType = value;
					this.OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Data units per pixel along the axis. SetDataBound and OnScaleChanged write it, and
		/// MapValue and the label builders read it. Setting it raises no change event.
		/// </summary>
		internal double XUnitScale
		{
			get { return this.xUnitScale; }

			set { this.xUnitScale = value; }
		}

		/// <summary>
		/// String labels are used only when StringLabelType is not Default and the array has at
		/// least one entry. Null or empty falls back to the LabelType builders.
		/// </summary>
		internal string [] StringLabels
		{
			get { return this.stringLabels; }

			set { this.stringLabels = value; }
		}

		internal StringLabelTypes StringLabelType
		{
			get { return this.stringLabelType; }

			set { this.stringLabelType = value; }
		}

		/// <summary>
		/// PreRenderInfo writes this layout record. The tick-mark label methods then read its
		/// overlap type, label width and truncated size from it.
		/// </summary>
		internal AxisSpaceInfo SpaceInfo
		{
			get { return this.spaceInfo; }

			set
			{
				if(!this.spaceInfo.Equals(value))
					this.spaceInfo = value;
			}
		}

		/// <summary>
		/// Side combines direction and position. Example: a horizontal axis at Near gives Bottom
		/// and a vertical axis at Far gives Right. Any other position gives VerticalInside for a
		/// horizontal axis and HorizontalInside for a vertical one.
		/// </summary>
		protected virtual AxisSide Side
		{
			get
			{
				bool hori = this.AxisType == AxisTypes.Horizontal;
				AxisPosition pos = this.Position;
				if(hori)
				{
					if(pos == AxisPosition.Near)
						return AxisSide.Bottom;
					else if(pos == AxisPosition.Far)
						return AxisSide.Top;
					else
						return AxisSide.VerticalInside;
				}
				else
				{
					if(pos == AxisPosition.Near)
						return AxisSide.Left;
					else if(pos == AxisPosition.Far)
						return AxisSide.Right;
					else
						return AxisSide.HorizontalInside;
				}
			}
		}

		/// <summary>
		/// This is the screen rectangle reserved for the axis. DrawAxis, DrawTickMark, the label
		/// methods and GetTitleBound place everything against its edges. Nothing in this class
		/// assigns it except through this setter.
		/// </summary>
		internal RectangleF Bound
		{
			get { return this.bound; }

			set { this.bound = value; }
		}

		#endregion

		#region OutPut Methods

		/// <summary>
		/// XUnitScale is data units per pixel along the axis. Example: Max 100, Min 0, Width 400
		/// gives 0.25. A zero extent leaves the previous scale in place to avoid dividing by zero.
		/// </summary>
		public void SetDataBound(RectangleF dataBound)
		{
			MDebug.Log(" (AdditionalAxis) SetDataBound: " + dataBound.ToString());
			// The bound is stored even when the zero-extent guard below skips the scale update.
			// MapValue and GenerateLabel's default range read it later.
			this.dataBound = dataBound;
			if(this.AxisType == AxisTypes.Horizontal)
			{
				if(this.dataBound.Width != 0)
					this.XUnitScale = (double)(this.Max - this.Min) / this.dataBound.Width;
			}
			else
			{
				// A vertical axis measures along the height. Example: Max 50, Min 10 and Height
				// 200 give 40 / 200 = 0.2.
				if(this.dataBound.Height != 0)
					this.XUnitScale = (double)(this.Max - this.Min) / this.dataBound.Height;
			}
		}

		/// <summary>
		/// The manager is created on first use and then kept. GenerateLabel and OnScaleTypeChanged
		/// therefore share one instance.
		/// </summary>
		private ScaleManager ScaleManager
		{
			get
			{
				if(this.scaleManager == null)
					this.scaleManager = new ScaleManager();

				return this.scaleManager;
			}
		}

		/// <summary>
		/// Maps a value to a screen coordinate along this axis. The Normal scale returns the value
		/// unchanged; Log maps through logMin and logMax; every other scale maps linearly onto
		/// dataBound. Example: Min 0, Max 100, dataBound.X 50, Width 200, value 25 gives
		/// 25/100*200+50 = 100.
		/// </summary>
		public double MapValue(double value)
		{
			MDebug.Log(" (AdditionalAxis) MapValue LogMax : Min : " + this.logMax.ToString() + " : " + this.logMin.ToString() + " Value : " + value.ToString());
			if(this.ScaleType == AxisScaleTypes.Normal)
			{
				// normal scale no scale conversion
				value = value;
			}
			else if(this.ScaleType != AxisScaleTypes.Log)
			{
				// For the linear case on a vertical axis, Min maps to dataBound.Y, the top edge,
				// and larger values move down. Example: Min 0, Max 100, Y 10, Height 200 and value
				// 100 give 1 * 200 + 10 = 210.
				if(this.AxisType == AxisTypes.Horizontal)
				{
					value = (value - (double)this.Min) / (double)(this.Max - this.Min) *
						this.dataBound.Width + this.dataBound.X;
				}
				else
				{
					value = (value - (double)this.Min) / (double)(this.Max - this.Min)
						* this.dataBound.Height + this.dataBound.Y;
				}
			}

			// Only ValueLabel goes through the log mapping below. A ValueLabel on a non-log scale
			// returns the linearly mapped value, or the unchanged one for Normal.
			if(this.LabelType == AxisLabelTypes.ValueLabel)
			{
				if(this.ScaleType != AxisScaleTypes.Log)
					return value;

				// Logarithmic mapping relies on logMin and logMax, which PreRenderInfo sets. It
				// divides by logMax - logMin, so equal bounds give infinity or NaN.
				double rev = this.GetLogValue(value);
				if(this.AxisType == AxisTypes.Horizontal)
				{
					rev = ((rev - this.logMin) * this.dataBound.Width)
						/ (this.logMax - this.logMin) + this.dataBound.X;
				}
				else
				{
					// The vertical case uses the same proportion along Height, offset by
					// dataBound.Y.
					rev = ((rev - this.logMin) * this.dataBound.Height)
						/ (this.logMax - this.logMin) + this.dataBound.Y;
				}

				return rev;
			}
			// For non-value labels without FitBorder, the point is pushed forward by one unit
			// cell, 1/XUnitScale pixels. Example: range 100 over 200 px gives XUnitScale 0.5, so
			// the shift is 2.
			if(!this.FitBorder)
				return value + 1/this.XUnitScale;

			// With FitBorder on, non-value labels keep the mapped position without the one-cell
			// shift.
			return value;
		}

		/// <summary>
		/// Returns 0 for non-positive input rather than throwing, so zero and negative data land at
		/// the log origin. A base of 0 or 1 throws, and so does any result that is infinite or NaN.
		/// </summary>
		private double GetLogValue(double input)
		{
			// The base is checked before the input, so a base of 0 or 1 throws even for zero or
			// negative data.
			if(this.Logbase == 0 || this.Logbase == 1)
				throw new ArithmeticException("Can't calculate logbase equal 0 or 1");

			if(input <= 0)
				return 0;

			double output = 0;
			// Example: input 1000 with base 10 gives 3. A negative base gives NaN, and the check
			// below turns that into an exception.
			output = Math.Log(input, (double)Logbase);

			if(double.IsInfinity(output) || double.IsNaN(output))
				throw new ArithmeticException("The data value can't convert to logbase value.");

			return output;
		}

		/// <summary>
		/// The test flag is true, so the out range stays at zero and is dropped. Each drawing
		/// method calls this and so rebuilds the labels from scratch on every draw.
		/// </summary>
		protected AxisLabels GenerateLabel()
		{
			double max, min;
			return GenerateLabel(true, out max, out min);
		}

		/// <param name="test">true: leave outMax and outMin at zero.</param>
		protected AxisLabels GenerateLabel(bool test, out double outMax, out double outMin)
		{
			// The labels come from three steps: choose a raw range, turn it into a ScaleInfo, then
			// build with the first builder that applies, in the order custom, string, then
			// LabelType.
			ScaleInfo scaleInfo = null;

			// Both outs are zeroed first, so they are assigned on every path, including the
			// default case that builds no labels.
			outMin = 0;
			outMax = 0;

			double max;
			double min;
			// An explicit Max and Min are used only when DefaultScale is off and the scale is not
			// Normal.
			if(!this.DefaultScale && this.ScaleType != AxisScaleTypes.Normal)
			{
				max = (double)this.Max;
				min = (double)this.Min;
			}
			else
			{
				// The default range comes from the data bound's edges. Example: a vertical
				// dataBound at Y 20 with Height 50 gives min 20 and max 70.
				if(this.AxisType == AxisTypes.Horizontal)
				{
					max = this.dataBound.Right;
					min = this.dataBound.Left;
				}
				else
				{
					max = this.dataBound.Bottom;
					min = this.dataBound.Top;
				}
			}

			// The backing field labelType is passed here, which is the same value LabelType
			// returns. The resulting ScaleInfo feeds every builder below and supplies Start and
			// Stop for the out range.
			scaleInfo = this.ScaleManager.CalculateScale(
				this.labelType, this.ScaleType, max, min, 
				this.StepScale, this.Logbase, this.FitBorder);

			AxisLabels labels = null;
			// Custom labels win whenever CustomLabel is visible, even when string labels or a
			// date-time type are also set.
			if(this.CustomLabel.Visible)
			{
				labels = new CustomLabelBuilder(
					scaleInfo, this, this.CustomLabel.Items, this.dataBound,
					this.FitBorder, this.XUnitScale).GetInstance();
				if(!test)
				{
					outMax = scaleInfo.Stop;
					outMin = scaleInfo.Start;
				}
			}
			else if(this.StringLabelType != StringLabelTypes.Default 
				&& this.StringLabels != null && this.StringLabels.Length > 0)
			{
				// Unlike the custom, log, numeric and date-time builders, the string builder is
				// not given XUnitScale.
				labels = new StringLabelBuilder(
					scaleInfo, this, this.StringLabels, this.dataBound,
					this.FitBorder).GetInstance();

				if(!test)
				{
					outMax = scaleInfo.Stop;
					outMin = scaleInfo.Start;
				}
			}
			else
			{
				// NumericLabel and ValueLabel share one branch. Any other label type reaches
				// default and leaves labels null, which the callers treat as having no labels.
				switch(this.LabelType)
				{
					case AxisLabelTypes.NumericLabel:
					case AxisLabelTypes.ValueLabel:
					{
						if(this.ScaleType == AxisScaleTypes.Log)
						{
							// The log builder receives the scale with Start and Stop as computed
							// for the Log scale type.
							AxisLabelBuilder logBuilder =
								new LogarithmLabelBuilder(scaleInfo, this,
								this.dataBound, this.XUnitScale);
							labels = logBuilder.GetInstance();

							// On a log scale, the out range is given as the exponents of Logbase
							// that bound Start and Stop. Start rounds down and Stop rounds up, as
							// the false and true flags select.
							if(!test)
							{
								outMin = ScaleManager.Log2Power(
									this.Logbase, scaleInfo.Start, false);
								outMax = ScaleManager.Log2Power(
									this.Logbase, scaleInfo.Stop, true);
							}
						}
						else
						{
							// The field xUnitScale is passed directly; it holds the same value as
							// the XUnitScale property.
							labels = new NumbericLabelBuilder(scaleInfo, this, 
								this.dataBound, this.xUnitScale).GetInstance();
							if(!test)
							{
								outMax = scaleInfo.Stop;
								outMin = scaleInfo.Start;
							}
						}

						break;
					}
					case AxisLabelTypes.DateTimeLabel:
					{
						// Date/time labels always auto-increment from StartDateTime. Because a
						// DateTime value is never null, the Equals(null) test is always true and
						// InitValue is always assigned.
						scaleInfo.AutoIncrease = true;
						if(!this.startDateTime.Equals(null))
							scaleInfo.InitValue = this.StartDateTime;

						// Both the fixed step and the custom TimeSpan are passed on, and the
						// builder receives both the enum and the span.
						labels = new DateTimeLabelBuilder(scaleInfo, this, this.dataBound,
							this.XUnitScale,this.DateTimeIncrease,this.CustomTimeSpan).GetInstance();

						if(!test)
						{
							outMax = scaleInfo.Stop;
							outMin = scaleInfo.Start;
						}

						break;
					}

					// With no builder, null is returned. PreRenderInfo then reserves only tick and
					// title space, and the drawing methods skip the labels.
					default: break;
				}
			}

			return labels;
		}

		/// <summary>
		/// Returns the outward reach of the ticks in pixels. Inside ticks add nothing, and a cross
		/// tick adds half its width. A non-zero result includes a 2 px gap. Example: an outside
		/// major tick of width 5 gives 7.
		/// </summary>
		private double MaxTickMarkWidth()
		{
			// outTick holds the major tick's outward reach and inTick the minor tick's. Example: a
			// major Cross of width 6 gives 3 and a minor Outside of width 4 gives 4, so the
			// maximum 4 plus the 2 px gap returns 6.
			double outTick = 0;
			double inTick = 0;
			if(this.MajorTickMark == TickMark.Outside)
				outTick = this.MajorTickMarkWidth;
			else if(this.MajorTickMark == TickMark.Cross)
				outTick = this.MajorTickMarkWidth / 2;

			if(this.MinorTickMark == TickMark.Outside)
				inTick = this.MinorTickMarkWidth;
			else if(this.MinorTickMark == TickMark.Cross)
				inTick = this.MinorTickMarkWidth / 2;

			double tickWidth = Math.Max(outTick, inTick);
			if(tickWidth != 0)
				return tickWidth + 2;

			return 0;
		}

		/// <summary>
		/// Measures the thickness the axis needs: tick reach, plus label depth, plus title height
		/// with 4 px padding. It records the chosen label layout in SpaceInfo, and the
		/// Draw*TickMarkLabel methods read that layout later. It must therefore run before the
		/// labels are drawn.
		/// </summary>
		public virtual AxisSpaceInfo PreRenderInfo(Plot plot, Graphics g, RectangleF testBound)
		{
			MDebug.Log(" (AdditionalAxis) PreRenderInfo ");
			double tickWidth;

			bool hori = this.AxisType == AxisTypes.Horizontal;
			bool vertInside = false;
			// NotOverlapped stays in place when there are no labels. It also stays when the scale
			// is Log and the label type is not ValueLabel, because neither detection branch below
			// runs in that case.
			AutoLabelTypes labelType = AutoLabelTypes.NotOverlapped;

			SizeF tSize = Size.Empty;
			SizeF tlSize = Size.Empty;
			float labelWidth = 0;
			// tickWidth begins as the tick reach and then collects the label depth and the title
			// height, giving the total axis thickness.
			tickWidth = this.MaxTickMarkWidth();
			string labelSample = string.Empty;
			double outMax;
			double outMin;
			// The test flag is false here, so outMax and outMin carry the scale range. On a log
			// scale that range becomes logMin and logMax.
			AxisLabels lbs = this.GenerateLabel(false, out outMax, out outMin);
			double extraHeight = 0;
			if(lbs != null)
			{
				// The longest formatted label is measured at the configured angle, and every size
				// below is taken from that one sample.
				labelSample = lbs.GetMaxString(this.LabelFormat);
				float labelAngle = this.LabelStyle.LabelAngle;
				tSize = Graphics2D.GetCircleStringSize(
					g, labelSample, this.LabelStyle.LabelFont, labelAngle);
				// labelWidth starts as the rotated sample's height. The Rotate90,
				// StaggeredRotate90 and Truncated cases replace it below.
				labelWidth = tSize.Height;
				// Depth is measured across the axis: the text height for a horizontal axis and the
				// text width for a vertical one.
				if(hori)
					extraHeight = tSize.Height;
				else
					extraHeight = tSize.Width;
				// A staggered LabelStyle doubles the depth here. An auto-detected Staggered result
				// doubles it again below.
				if(this.LabelStyle.Staggered)
					extraHeight *= 2;

				// test overlapped 
				if(this.ScaleType.Equals(AxisScaleTypes.Log)
					&& this.LabelType == AxisLabelTypes.ValueLabel)
				{
					// Log overlap detection applies only to value labels and also takes LogArrow,
					// Logbase and XUnitScale into account.
					labelType = ScaleManager.DetectedLogOverlap(
						lbs, this.LogArrow, this.ScaleType, this.Logbase,
						this.LabelFormat, this.LabelStyle, g, this.XUnitScale, hori);
				}
				else if(this.ScaleType != AxisScaleTypes.Log)
				{
					// Only the horizontal detection fills tlSize with the truncated label size. On
					// a vertical axis tlSize stays empty.
					if(hori)
						labelType = ScaleManager.DetectedHorizontalOverlap(
							plot,g, lbs,this.LabelFormat,this.LabelStyle, out tlSize);
					else
						labelType = ScaleManager.DetectedVerticalOverlap(
							plot,g, lbs, this.LabelFormat,this.LabelStyle);
				}

				// On any log scale MapValue reads logMin and logMax; GenerateLabel already gives
				// them as exponents.
				if(this.ScaleType == AxisScaleTypes.Log)
				{
					this.logMin = outMin;
					this.logMax = outMax;
				}

				// Example: with a text height of 12, LabelStyle.Staggered gives 24 and a detected
				// Staggered result gives 48.
				if(labelType == AutoLabelTypes.Staggered)
					extraHeight *= 2;
				else if(labelType == AutoLabelTypes.Rotate45)
				{
					// Rotate45 replaces the depth with the 45-degree size, which drops any
					// doubling from LabelStyle.Staggered.
					if(hori)
						extraHeight = Graphics2D.GetCircleStringSize(g,
							labelSample, this.LabelStyle.LabelFont, 45).Height;
					else
						extraHeight = Graphics2D.GetCircleStringSize(g,
							labelSample, this.LabelStyle.LabelFont, 45).Width;
				}
				else if(labelType == AutoLabelTypes.Rotate90)
				{
					// At 90 degrees the label stands on end, so the unrotated-angle measurement's
					// width becomes both the label width and the depth.
					labelWidth = tSize.Width;
					extraHeight = tSize.Width;
				}
				else if(labelType == AutoLabelTypes.StaggeredRotate90)
				{
					// Under StaggeredRotate90 the label width is the unrotated text width. It is
					// doubled because alternate labels sit one row further out.
					labelWidth = g.MeasureString(
						labelSample, this.LabelStyle.LabelFont).Width;
					extraHeight = labelWidth * 2;
				}
				else if(labelType == AutoLabelTypes.Truncated)
				{
					// The truncated layouts take their height from tlSize. Because only horizontal
					// detection fills tlSize, a vertical axis would get zero depth here.
					extraHeight = tlSize.Height;
					labelWidth = tlSize.Height;
				}
				else if(labelType == AutoLabelTypes.TruncatedStaggered)
				{
					extraHeight = tlSize.Height * 2;
					labelWidth = tlSize.Height;
				}
			}

			// Example: a tick reach of 7 plus a label depth of 12 gives 19. A visible title with a
			// text height of 14 then adds 18, for 37 in total.
			tickWidth = tickWidth + extraHeight;

			if(this.TitleStyle.Visible)
			{
				tickWidth += g.MeasureString(this.TitleStyle.Text,
					this.TitleStyle.Font).Height + 4;
			}

			if(hori)
			{
				// Only horizontal axes pass the truncated size. Vertical axes report the rotated
				// label width as the label width.
				this.SpaceInfo = new AxisSpaceInfo((float)tickWidth,
					labelWidth, labelSample, vertInside, this.Side,labelType,tlSize);
			}
			else
			{
				this.SpaceInfo = new AxisSpaceInfo((float)tickWidth,
					tSize.Width, labelSample, vertInside, this.Side,labelType);
			}

			return this.SpaceInfo;
		}

		/// <summary>
		/// Only the axis line and the title are drawn here; ticks, labels and grids come from the
		/// other Draw methods. DrawTickMarkLabel also ends by drawing the title.
		/// </summary>
		public void Draw(Graphics g)
		{
			if(!this.Visible)
				return;

			this.DrawAxis(g);
			this.DrawAxisTitle(g);
		}

		public void DrawAxis(Graphics g)
		{
			// A transparent axis color skips the line. DrawTickMark makes the same test, so the
			// ticks disappear with it.
			if(this.Color == Color.Transparent)
				return;

			AxisSide side = this.Side;

			Color color = this.Color;
			// The pen takes its width, end caps and dash style from the axis style.
			Pen pen = new Pen(color);
			pen.Width = (float)this.Thickness;
			pen.StartCap = this.StartCapStyle;
			pen.EndCap = this.EndCapStyle;
			pen.DashStyle = this.DashStyle;

			PointF start = PointF.Empty;
			PointF end = PointF.Empty;

			// The container keeps the pen and any drawing state from leaking to later drawing. The
			// line sits on the edge of Bound that faces the plot.
			GraphicsContainer gc = g.BeginContainer();

			switch(side)
			{
				// The inside sides share their outer counterparts' edges: VerticalInside draws
				// like Bottom along Bound's top edge, and HorizontalInside draws like Right along
				// Bound's left edge.
				case AxisSide.Bottom:
				case AxisSide.VerticalInside:
				{
					start = this.Bound.Location;
					end = new PointF(this.Bound.Right, start.Y);

					break;
				}
				case AxisSide.Top:
				{
					start = new PointF(this.Bound.Left, this.Bound.Bottom);
					end = new PointF(this.Bound.Right, start.Y);

					break;
				}
				case AxisSide.Left:
				{
					start = new PointF(this.Bound.Right, this.Bound.Top);
					end = new PointF(start.X, this.Bound.Bottom);

					break;
				}
				case AxisSide.Right:
				case AxisSide.HorizontalInside:
				{
					start = new PointF(this.Bound.Left, this.Bound.Top);
					end = new PointF(start.X, this.Bound.Bottom);

					break;
				}
			}
			// A degenerate line is skipped. This also covers sides that match no case, where start
			// and end both stay empty.
			if(!start.Equals(end))
				g.DrawLine(pen, start, end);

			// The container is closed before the pen is disposed, so the drawing state is restored
			// after the line.
			g.EndContainer(gc);
			pen.Dispose();
		}

		/// <summary>
		/// This method is called only from DrawMajorGrid, which passes its own labels, possibly
		/// null.
		/// </summary>
		private void DrawMinorGrid(Plot plot, Graphics g, AxisLabels labels)
		{
			if(labels == null || !this.MinorGrid.Visible)
				return;

			// The grid color's own alpha is replaced by the Alpha setting.
			Color color = Color.FromArgb((int)this.MinorGrid.Alpha, 
				this.MinorGrid.Color);
			Pen pen = new Pen(color, (float)this.MinorGrid.Thickness);
			pen.DashStyle = this.MinorGrid.DashStyle;

			bool hori = this.AxisType == AxisTypes.Horizontal;

			GridScaleType unitType = this.MinorGrid.ScaleType;
			float unitScale = (float)this.MinorGrid.StepScale;
			float percent = 0;

			// A percent step of 100 or more would place no minor line between two major ticks, so
			// nothing is drawn. A zero or negative step would make the loops below run forever.
			if((unitType == GridScaleType.Percent && unitScale >= 100) || unitScale <= 0)
				return;

			PointF start = PointF.Empty;
			PointF end = PointF.Empty;

			// Lines are drawn between consecutive labels, so the labels must be sorted by value. A
			// list with fewer than two labels draws nothing.
			labels.SortbyValue();
			int i;
			PointF pt1;
			PointF pt2;

			if(hori)
			{
				// Example: if World2Screen(5, 0).X is 150 and World2Screen(0, 0).X is 100, a Unit
				// step of 5 becomes 50 px.
				if(unitType == GridScaleType.Unit)
				{
					// A Unit step is converted into a pixel step measured along the axis.
					unitScale = plot.World2Screen(unitScale, 0).X
						- plot.World2Screen(0, 0).X;
				}
				// A Unit step that converts to zero or a negative pixel distance stops here, since
				// the loops below could not advance.
				if(unitScale <= 0)
				{
					pen.Dispose();
					return;
				}
				start.Y = plot.ViewportBound.Top;
				end.Y = plot.ViewportBound.Bottom;

				// Percent example: pt1.X 100, pt2.X 200 and a step of 25 draw lines at 125, 150
				// and 175. The loop stops at 100 percent, so the major line itself is not redrawn.
				for(i=0;i<labels.Count-1;i++)
				{
					pt1 = plot.World2Screen(labels[i].Location);
					pt2 = plot.World2Screen(labels[i+1].Location);

					if(unitType == GridScaleType.Percent)
					{
						percent = unitScale;
						while(percent < 100)
						{
							start.X = end.X = pt1.X + Math.Abs(pt1.X - pt2.X) * percent * 0.01f;
							g.DrawLine(pen,start,end);
							percent += unitScale;
						}
					}
					else
					{
						// Unit mode steps right from pt1.X and stops before pt2.X. When pt2.X is
						// not to the right of pt1.X, it draws nothing.
						percent = pt1.X + unitScale;
						while(percent < pt2.X)
						{
							start.X = end.X = percent;
							g.DrawLine(pen,start,end);
							percent += unitScale;
						}
					}
				}
			}
			else
			{
				if(unitType == GridScaleType.Unit)
				{
					// The vertical conversion takes the absolute difference, because screen Y
					// grows downward and the raw difference may be negative.
					unitScale = Math.Abs(plot.World2Screen(0,unitScale).Y
						- plot.World2Screen(0, 0).Y) ;
				}
				if(unitScale <= 0)
				{
					pen.Dispose();
					return;
				}
				start.X = plot.ViewportBound.Left;
				end.X = plot.ViewportBound.Right;

				for(i=0;i<labels.Count-1;i++)
				{
					pt1 = plot.World2Screen(labels[i].Location);
					pt2 = plot.World2Screen(labels[i+1].Location);

					if(unitType == GridScaleType.Percent)
					{
						percent = unitScale;
						while(percent < 100)
						{
							// The vertical screen Y grows downward, so the minor lines step up
							// from pt1 by subtracting.
							start.Y = end.Y = pt1.Y - Math.Abs(pt1.Y - pt2.Y) * percent*0.01f;
							g.DrawLine(pen,start,end);
							percent += unitScale;
						}
					}
					else
					{
						// Unit mode steps upward from pt1.Y and stops before reaching pt2.Y.
						percent = pt1.Y - unitScale;
						while(percent > pt2.Y)
						{
							start.Y = end.Y = percent;
							g.DrawLine(pen,start,end);
							percent -= unitScale;
						}
					}
				}
			}

			pen.Dispose();
		}

		/// <summary>
		/// The minor grid is drawn only through this method, after the early return. Hiding the
		/// major grid therefore hides the minor grid as well.
		/// </summary>
		public void DrawMajorGrid(Plot plot, Graphics g)
		{
			if(!this.MajorGrid.Visible)
				return;

			AxisLabels labels = this.GenerateLabel();
			if( labels != null)
			{
				Color color = Color.FromArgb(
					(int)this.MajorGrid.Alpha, this.MajorGrid.Color);
				Pen pen = new Pen(color, (float)this.MajorGrid.Thickness);
				pen.DashStyle = this.MajorGrid.DashStyle;

				bool hori = this.AxisType == AxisTypes.Horizontal; 

				PointF start = PointF.Empty;
				PointF end = PointF.Empty;

				if(hori)
				{
					start.Y = plot.ViewportBound.Top;
					end.Y = plot.ViewportBound.Bottom;

					// Plain lines are drawn one per label in any order, so no sort is needed here;
					// DrawMinorGrid sorts later.
					if(!this.Interlaced)
					{
						for(int i=0;i<labels.Count;i++)
						{
							PointF pt = plot.World2Screen(labels[i].Location);
							start.X = end.X = pt.X;
							g.DrawLine(pen,start,end);
						}
					}
					else
					{
						// startX keeps the previous line's X so the band can be filled back to it.
						float startX = 0;
						Color brushColor = 
							Color.FromArgb((int)this.MajorGrid.Alpha, this.AlternateColor);
						SolidBrush brush = new SolidBrush(brushColor);
						labels.SortbyValue();
						for(int i=0;i<labels.Count;i++)
						{
							PointF pt = plot.World2Screen(labels[i].Location);
							start.X = end.X = pt.X;

							// Bands are filled between each odd and even label pair (1 to 2, 3 to
							// 4, and so on). The gaps 0 to 1, 2 to 3 and so on stay empty.
							if(i != 0 && (i % 2 == 0))
								g.FillRectangle(brush,
									RectangleF.FromLTRB(
									Math.Min(startX,start.X),
									start.Y,
									Math.Max(startX,start.X),
									end.Y));

							g.DrawLine(pen,start,end);

							startX = start.X;
						}

						// With an even count, the last gap pairs with nothing. The strips between
						// the outer labels and the viewport edges are then filled so the
						// alternation carries on to the edges. Inverted is always false here, so
						// the non-inverted branch runs.
						if(labels.Count % 2 == 0 && labels.Count > 1)
						{
							PointF ptLeft;
							PointF ptRight;

							if(this.Inverted)
							{
								ptLeft = plot.World2Screen(labels[labels.Count - 1].Location);
								ptRight = plot.World2Screen(labels[0].Location);
							}
							else
							{
								ptLeft = plot.World2Screen(labels[0].Location);
								ptRight = plot.World2Screen(labels[labels.Count - 1].Location);
							}

							// Example with four labels: the band between labels 1 and 2 is filled,
							// the gaps 0 to 1 and 2 to 3 stay empty, and the strips from the
							// viewport edges to labels 0 and 3 are filled, so filled and empty
							// keep alternating.
							if(ptLeft.X > plot.ViewportBound.Left)
							{
								int outerStart = plot.ViewportBound.Left;
								g.FillRectangle(brush,
									RectangleF.FromLTRB(
									Math.Min(ptLeft.X,outerStart),
									start.Y,
									Math.Max(ptLeft.X,outerStart),
									end.Y));
							}

							if(ptRight.X < plot.ViewportBound.Right)
							{
								int outerStart = plot.ViewportBound.Right;
								g.FillRectangle(brush,
									RectangleF.FromLTRB(
									Math.Min(ptRight.X,outerStart),
									start.Y,
									Math.Max(ptRight.X,outerStart),
									end.Y));
							}
						}

						brush.Dispose();
					}
				}
				else
				{
					// For a vertical axis, each grid line spans the viewport width at the label's
					// screen Y.
					start.X = plot.ViewportBound.Left;
					end.X = plot.ViewportBound.Right;

					if(!this.Interlaced)
					{
						for(int i=0;i<labels.Count;i++)
						{
							PointF pt = plot.World2Screen(labels[i].Location);
							start.Y = end.Y = pt.Y;
							g.DrawLine(pen,start,end);
						}
					}
					else
					{
						// startY keeps the previous line's Y for the band fill.
						float startY = 0;
						Color brushColor = Color.FromArgb((int)this.MajorGrid.Alpha, this.AlternateColor);
						SolidBrush brush = new SolidBrush(brushColor);

						labels.SortbyValue();
						for(int i=0;i<labels.Count;i++)
						{
							PointF pt = plot.World2Screen(labels[i].Location);
							start.Y = end.Y = pt.Y;

							// The vertical bands use the same odd and even pairing as the
							// horizontal ones.
							if(i != 0 && (i % 2 == 0))
								g.FillRectangle(brush,
									RectangleF.FromLTRB(
									start.X,
									Math.Min(start.Y,startY),
									end.X,
									Math.Max(start.Y,startY)));

							g.DrawLine(pen,start,end);
							startY = start.Y;
						}

						if(labels.Count % 2 == 0 && labels.Count > 1)
						{
							PointF ptTop;
							PointF ptBottom;

							if(this.Inverted)
							{
								ptTop = plot.World2Screen(labels[labels.Count - 1].Location);
								ptBottom = plot.World2Screen(labels[0].Location);
							}
							else
							{
								ptTop = plot.World2Screen(labels[0].Location);
								ptBottom = plot.World2Screen(labels[labels.Count - 1].Location);
							}

							// After sorting, the first label's strip reaches to the viewport
							// bottom and the last label's strip reaches to the viewport top.
							if(ptTop.Y < plot.ViewportBound.Bottom)
							{
								int outerStart = plot.ViewportBound.Bottom;
								g.FillRectangle(brush,
									RectangleF.FromLTRB(
									start.X,
									Math.Min(ptTop.Y,outerStart),
									end.X,
									Math.Max(ptTop.Y,outerStart)));
							}

							if(ptBottom.Y > plot.ViewportBound.Top)
							{
								int outerStart = plot.ViewportBound.Top;
								g.FillRectangle(brush,
									RectangleF.FromLTRB(
									start.X,
									Math.Min(ptBottom.Y,outerStart),
									end.X,
									Math.Max(ptBottom.Y,outerStart)));
							}
						}

						brush.Dispose();
					}
				}

				// The pen exists only inside this block, so it is disposed here; DrawMinorGrid
				// then creates its own.
				pen.Dispose();
			}

			this.DrawMinorGrid(plot, g,labels);
		}

		public void DrawTickMarkLabel(
			Plot ploter,
			Graphics g)
		{
			if(!this.Visible)
				return;

			// The ticks are drawn inside the side methods. A transparent LabelColor or null labels
			// therefore skip the ticks as well, while the title below is still drawn.
			AxisLabels labels = this.GenerateLabel();
			if( labels != null && this.LabelStyle.LabelColor != Color.Transparent)
			{
				AxisSide side = this.Side;

				// Sorting keeps the staggering even and odd indices in value order, so alternate
				// labels land on alternate rows.
				labels.SortbyValue();
				switch(side)
				{
					case AxisSide.Left:
					{
						this.DrawLeftSideTickMarkLabel(
							ploter, g, labels, AxisSide.Left);
						break;
					}
					case AxisSide.Right:
					case AxisSide.HorizontalInside:
					{
						this.DrawRightSideTickMarkLabel(
							ploter, g, labels, side);
						break;
					}
					case AxisSide.Bottom:
					case AxisSide.VerticalInside:
					{
						this.DrawBottomSideTickMarkLabel(
							ploter, g, labels, side);
						break;
					}
					case AxisSide.Top:
					{
						this.DrawTopSideTickMarkLabel(
							ploter, g, labels, AxisSide.Top);
						break;
					}
				}
			}

			this.DrawAxisTitle(g);

		}

		protected virtual void DrawLeftSideTickMarkLabel(
			Plot plot,
			Graphics g,
			AxisLabels labels,
			AxisSide side)
		{
			if(labels != null)
			{
				PointF worldLocation;
				Font labelFont = this.LabelStyle.LabelFont;
				float labelAngle = this.LabelStyle.LabelAngle;
				bool flippedText = this.LabelStyle.FlippedText;

				float tickWidth = (float)this.MaxTickMarkWidth();
				// tickHeight holds Bound's right edge, the line DrawAxis draws for the Left side.
				// The labels end at that edge minus the tick reach.
				float tickHeight = this.Bound.Right;
				for(int i=0;i<labels.Count;i++)
				{
					worldLocation = plot.World2Screen(labels[i].Location);

					// The tick is drawn at the label's screen position, and then only the label's
					// X is moved out past the tick reach. Even-indexed labels are shifted one
					// label width further out when staggered.
					DrawTickMark(g, worldLocation, this.Bound, side);
					// Example: Bound.Right 80 and a tick reach of 7 give X 73, with Far alignment
					// so the text ends there. A staggered even label moves further left by
					// SpaceInfo.LabelWidth.
					worldLocation.X = tickHeight - tickWidth;
					if(this.SpaceInfo.OverlappedType == AutoLabelTypes.Staggered
						|| this.LabelStyle.Staggered)
					{
						if(i % 2 == 0)
							worldLocation.X = worldLocation.X - this.SpaceInfo.LabelWidth;
					}
					if(labels[i].Enable)
					{
						Graphics2D.DrawCircleString(
							g, worldLocation, this.SpaceInfo.TruncatedSize, labels[i].ToString(LabelFormat),
							labelFont,this.LabelStyle.LabelColor,labelAngle, flippedText,
							StringAlignment.Far,StringAlignment.Center);
					}
				}
			}
		}

		protected virtual void DrawRightSideTickMarkLabel(
			Plot plot,
			Graphics g,
			AxisLabels labels,
			AxisSide side)
		{
			if(labels != null)
			{
				PointF worldLocation;
				Font labelFont = this.LabelStyle.LabelFont;
				float labelAngle = this.LabelStyle.LabelAngle;
				bool flippedText = this.LabelStyle.FlippedText;

				float tickWidth = (float)this.MaxTickMarkWidth();
				float tickHeight = this.Bound.Left;
				for(int i=0;i<labels.Count;i++)
				{
					worldLocation = plot.World2Screen(labels[i].Location);

					DrawTickMark(g, worldLocation, this.Bound, side);
					// The right side mirrors the left: X is Bound.Left plus the tick reach, with
					// Near alignment so the text starts past the ticks.
					worldLocation.X = tickHeight + tickWidth;
					if(this.SpaceInfo.OverlappedType == AutoLabelTypes.Staggered
						|| this.LabelStyle.Staggered)
					{
						if(i % 2 == 0)
							worldLocation.X = worldLocation.X + this.SpaceInfo.LabelWidth;
					}

					if(labels[i].Enable)
					{
						Graphics2D.DrawCircleString(
							g,worldLocation, this.SpaceInfo.TruncatedSize, labels[i].ToString(LabelFormat),
							labelFont,this.LabelStyle.LabelColor,labelAngle, flippedText,
							StringAlignment.Near,StringAlignment.Center);
					}
				}
			}
		}

		protected virtual void DrawBottomSideTickMarkLabel(
			Plot plot,
			Graphics g,
			AxisLabels labels,
			AxisSide side)
		{
			if(labels != null)
			{
				PointF worldLocation;
				Font labelFont = this.LabelStyle.LabelFont;
				float labelAngle = this.LabelStyle.LabelAngle;
				bool flippedText = this.LabelStyle.FlippedText;
				float tickWidth = (float)this.MaxTickMarkWidth();
				float tickHeight = this.Bound.Top;
				// The alignment variables carry over between iterations. Once a label switches to
				// centered alignment, every later label keeps it.
				StringAlignment lineAlign		= StringAlignment.Near;
				StringAlignment alignment		= StringAlignment.Near;

				for(int i=0;i<labels.Count;i++)
				{
					worldLocation = plot.World2Screen(labels[i].Location);

					DrawTickMark(g, worldLocation, this.Bound, side);
					// Labels start below Bound's top edge, which is the axis line, by the tick
					// reach. Staggered even labels drop one more LabelWidth.
					worldLocation.Y = tickHeight + tickWidth;
					// In a staggered layout, even indices take the stagger branch, so they never
					// reach the rotation checks below. They keep the LabelStyle angle.
					if((this.SpaceInfo.OverlappedType == AutoLabelTypes.Staggered || this.LabelStyle.Staggered)
						&& i % 2 == 0)
						worldLocation.Y = worldLocation.Y + this.SpaceInfo.LabelWidth;
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.Rotate45)
						labelAngle = 45;
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.Rotate90)
						labelAngle = 90;
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.StaggeredRotate90)
					{
						labelAngle = 90;
						if(i % 2 == 0)
							worldLocation.Y = worldLocation.Y + this.SpaceInfo.LabelWidth;
					}
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.Truncated)
					{
						labelAngle = 0;
					}
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.TruncatedStaggered)
					{
						labelAngle = 0;
						if(i % 2 == 0)
							worldLocation.Y = worldLocation.Y + this.SpaceInfo.LabelWidth;
					}

					// Example: at angle 0 the line alignment becomes Center and the other stays
					// Near. At 45, only the second alignment becomes Center.
					if(labelAngle == 0 || labelAngle == 180)
					{
						lineAlign = StringAlignment.Center;
					}
					else
					{
						alignment = StringAlignment.Center;
					}

					if(labels[i].Enable)
					{
						Graphics2D.DrawCircleString(
							g, worldLocation, this.SpaceInfo.TruncatedSize, labels[i].ToString(LabelFormat),
							labelFont,this.LabelStyle.LabelColor,labelAngle, flippedText,
							lineAlign,alignment);
					}
				}
			}
		}

		protected virtual void DrawTopSideTickMarkLabel(
			Plot plot,
			Graphics g,
			AxisLabels labels,
			AxisSide side)
		{
			if(labels != null)
			{
				PointF worldLocation;
				Font labelFont = this.LabelStyle.LabelFont;
				float labelAngle = this.LabelStyle.LabelAngle;
				bool flippedText = this.LabelStyle.FlippedText;

				float tickWidth = (float)this.MaxTickMarkWidth();
				float tickHeight = this.Bound.Bottom;
				StringAlignment lineAlign = StringAlignment.Near;
				StringAlignment alignment = StringAlignment.Near;
				for(int i=0;i<labels.Count;i++)
				{
					worldLocation = plot.World2Screen(labels[i].Location);

					DrawTickMark(g, worldLocation, this.Bound, side);
					// The top side mirrors the bottom: offsets are subtracted, and the angles are
					// 315 and 270 instead of 45 and 90.
					worldLocation.Y = tickHeight - tickWidth;
					if((this.SpaceInfo.OverlappedType == AutoLabelTypes.Staggered || this.LabelStyle.Staggered)
						&& i % 2 == 0)
						worldLocation.Y = worldLocation.Y - this.SpaceInfo.LabelWidth;
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.Rotate45)
						labelAngle = 315;
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.Rotate90)
						labelAngle = 270;
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.StaggeredRotate90)
					{
						labelAngle = 270;
						if(i % 2 == 0)
							worldLocation.Y = worldLocation.Y - this.SpaceInfo.LabelWidth;
					}
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.Truncated)
					{
						labelAngle = 0;
					}
					else if(this.SpaceInfo.OverlappedType == AutoLabelTypes.TruncatedStaggered)
					{
						labelAngle = 0;
						if(i % 2 == 0)
							worldLocation.Y = worldLocation.Y - this.SpaceInfo.LabelWidth;
					}

					// Once horizontal text has set the second alignment to Far, a later rotated
					// label changes it to Center. Because the values carry over, the order of
					// labels affects the alignment.
					if(labelAngle == 0 || labelAngle == 180)
					{
						lineAlign = StringAlignment.Center;
						alignment = StringAlignment.Far;
					}
					else
					{
						alignment = StringAlignment.Center;
					}

					if(labels[i].Enable)
					{
						Graphics2D.DrawCircleString(
							g, worldLocation, this.SpaceInfo.TruncatedSize, labels[i].ToString(LabelFormat),
							labelFont,this.LabelStyle.LabelColor,labelAngle, flippedText,
							lineAlign,alignment);
					}
				}
			}
		}

		/// <summary>
		/// Draws the major tick only. Minor tick settings affect the reserved space but are never
		/// drawn here. Inside and outside are relative to the axis edge that faces the plot.
		/// </summary>
		private void DrawTickMark(Graphics g, 
			PointF location, RectangleF bound, AxisSide side)
		{
			if(this.Color == Color.Transparent)
				return;

			Pen pen = new Pen(this.Color);
			pen.Alignment = PenAlignment.Center;
			PointF start = PointF.Empty;
			PointF end = PointF.Empty;

			bool inside = this.MajorTickMark == TickMark.Inside;
			bool outside = this.MajorTickMark == TickMark.Outside;
			bool cross = this.MajorTickMark == TickMark.Cross;
			// The minor tick width is not used here, so only the major tick's reach is drawn.
			float tickWidth = this.MajorTickMarkWidth;

			// With None or a zero width, start and end both stay empty and equal, so the check at
			// the end draws nothing.
			if(this.MajorTickMark != TickMark.None && tickWidth != 0)
			{
				switch(side)
				{
					case AxisSide.Bottom:
					case AxisSide.VerticalInside:
					{
						// Example on the Bottom side with bound.Y 300 and width 5: inside draws
						// from 295 to 300, outside from 300 to 305, and cross from 297.5 to 302.5.
						if(inside)
						{
							start = new PointF(location.X, 
								bound.Y - tickWidth);
							end = new PointF(start.X, bound.Y);
						}
						else if(outside)
						{
							start = new PointF(location.X, bound.Y);
							end = new PointF(start.X,bound.Y + tickWidth);
						}
						else if(cross)
						{
							start = new PointF(location.X, 
								bound.Y - tickWidth / 2);
							end = new PointF(start.X, 
								bound.Y + tickWidth / 2);
						}

						break;
					}
					case AxisSide.Top:
					{
						if(inside)
						{
							start = new PointF(location.X,bound.Bottom);
							end = new PointF(start.X, bound.Bottom + tickWidth);
						}
						else if(outside)
						{
							start = new PointF(location.X,bound.Bottom - tickWidth);
							end = new PointF(start.X,bound.Bottom);
						}
						else if(cross)
						{
							start = new PointF(location.X,
								bound.Bottom - tickWidth / 2);
							end = new PointF(start.X,
								bound.Bottom + tickWidth / 2);
						}

						break;
					}
					case AxisSide.Left:
					{
						// On the Left side the axis sits at bound.Right. Inside ticks reach right,
						// toward the plot, and outside ticks reach left.
						if(inside)
						{
							start = new PointF(bound.Right,location.Y);
							end = new PointF(bound.Right + tickWidth, location.Y);
						}
						else if(outside)
						{
							start = new PointF(bound.Right,location.Y);
							end = new PointF(bound.Right - tickWidth, location.Y);
						}
						else if(cross)
						{
							start = new PointF(bound.Right - tickWidth / 2,
								location.Y);
							end = new PointF(bound.Right + tickWidth / 2,
								location.Y);
						}

						break;
					}
					case AxisSide.Right:
					case AxisSide.HorizontalInside:
					{
						// On the Right side the axis sits at bound.Left. Inside ticks reach left,
						// toward the plot, and outside ticks reach right.
						if(inside)
						{
							start = new PointF(bound.Left,location.Y);
							end = new PointF(bound.Left - tickWidth, location.Y);
						}
						else if(outside)
						{
							start = new PointF(bound.Left,location.Y);
							end = new PointF(bound.Left + tickWidth, location.Y);
						}
						else if(cross)
						{
							start = new PointF(bound.Left - tickWidth / 2,
								location.Y);
							end = new PointF(bound.Left + tickWidth / 2,
								location.Y);
						}

						break;
					}
				}
			}
			// Pens for skipped ticks are still created and disposed.
			if(!start.Equals(end))
				g.DrawLine(pen, start, end);

			pen.Dispose();
		}

		/// <summary>
		/// The title strip is the title text height, placed on the outer edge of Bound. Sides that
		/// match no case return Empty, and DrawAxisTitle then skips them.
		/// </summary>
		private RectangleF GetTitleBound(Graphics g)
		{
			// The measured text height is used as the strip thickness for every side, including
			// the vertical ones. Example: Bound (0, 0, 60, 300), a text height of 14 and the Right
			// side give (46, 0, 14, 300).
			float width = g.MeasureString(this.TitleStyle.Text, 
				this.TitleStyle.Font).Height;

			AxisSide side = this.Side;

			if(side == AxisSide.Left)
			{
				return new RectangleF(this.Bound.Location,
					new SizeF(width,this.Bound.Height));
			}
			else if(side == AxisSide.Right)
			{
				return new RectangleF(this.Bound.Right - width,
					this.Bound.Y,
					width,this.Bound.Height);
			}
			else if(side == AxisSide.Top)
			{
				return new RectangleF(this.Bound.Location,
					new SizeF(this.Bound.Width,width));
			}
			else if(side == AxisSide.Bottom)
			{
				return new RectangleF(this.Bound.X,
					this.Bound.Bottom - width,
					this.Bound.Width,width);
			}
			else if(side == AxisSide.HorizontalInside)
			{
				return new RectangleF(this.Bound.Right - width,
					this.Bound.Y,
					width,this.Bound.Height);
			}
			else if(side == AxisSide.VerticalInside)
			{
				return new RectangleF(this.Bound.X,
					this.Bound.Bottom - width,
					this.Bound.Width, width);
			}
			else
				return RectangleF.Empty;
		}

		public void DrawAxisTitle(Graphics g)
		{
			if(!this.TitleStyle.Visible)
				return;

			RectangleF titleBounds = this.GetTitleBound(g);
			AxisSide side = AxisSide.Bottom;
			side = this.Side;

			if(!titleBounds.IsEmpty)
			{
				// The alignment comes from TextAlign, and the format is disposed along with both
				// brushes at the end.
				StringFormat titleformat = 
					LayoutUtils.ConvertEnumtoStrigFormat(this.TitleStyle.TextAlign);
				SolidBrush backBrush = new SolidBrush(this.TitleStyle.BackColor);
				SolidBrush foreBrush = new SolidBrush(this.TitleStyle.ForeColor);

				// The background brush is created even when the back color is transparent and
				// nothing is filled.
				if(!this.TitleStyle.BackColor.Equals(Color.Transparent))
					g.FillRectangle(backBrush, titleBounds);

				// A left title is turned 180 degrees and then drawn vertically, so it reads bottom
				// to top. The translate moves the rotated origin to the top-left of the title
				// bounds. The smoothing mode and text hint are applied again inside the new
				// container.
				if(side == AxisSide.Left)
				{
					SmoothingMode orgSmoothingMode = g.SmoothingMode;
					TextRenderingHint orgTextRenderingHint = g.TextRenderingHint;
					GraphicsContainer gc = g.BeginContainer();
					g.RotateTransform(180);
					// Trace with bounds (0, 0, 14, 300): after the rotate and translate, the
					// drawing rectangle's corner (0, 0) lands on (14, 300) and (14, 300) lands on
					// (0, 0). The rectangle therefore covers the bounds exactly, upside down.
					g.TranslateTransform(- titleBounds.Right, - titleBounds.Bottom);

					g.SmoothingMode = orgSmoothingMode;
					g.TextRenderingHint = orgTextRenderingHint;

					titleformat.FormatFlags = StringFormatFlags.DirectionVertical;
					g.DrawString(this.TitleStyle.Text, this.TitleStyle.Font, 
						foreBrush, new RectangleF(0, 0, titleBounds.Width, titleBounds.Height), 
						titleformat);

					g.EndContainer(gc);
				}
				else if(side == AxisSide.Right
					|| side == AxisSide.HorizontalInside)
				{
					// Right-side and inside titles use vertical text direction without rotation,
					// so they read top to bottom.
					titleformat.FormatFlags = StringFormatFlags.DirectionVertical;

					g.DrawString(this.TitleStyle.Text, this.TitleStyle.Font, 
						foreBrush, titleBounds, titleformat);
				}				
				else 
				{
					g.DrawString(this.TitleStyle.Text, this.TitleStyle.Font, 
						foreBrush, titleBounds, titleformat);
				}

				backBrush.Dispose();
				foreBrush.Dispose();

				titleformat.Dispose();
			}
		}

		/// <summary>
		/// This is the 3-D form of DrawMajorGrid. Each grid line is split across the floor and
		/// ceiling walls, or the left and right walls, plus the back wall, using MakeDepth. Side
		/// walls are shaded with Wall.GetSideColor. It follows the same odd and even band pairing
		/// and edge-strip rules.
		/// </summary>
		public void DrawPerspectiveMajorGrid(Plot plot, Graphics g, Size depth, WallStyle wall)
		{
			if(!this.MajorGrid.Visible)
				return;

			AxisLabels labels = this.GenerateLabel();
			if(labels == null)
				return;

			Color color = Color.FromArgb((int)this.MajorGrid.Alpha, 
				this.MajorGrid.Color);
			Pen pen = new Pen(color, (float)this.MajorGrid.Thickness);
			pen.DashStyle = this.MajorGrid.DashStyle;

			bool hori = this.AxisType == AxisTypes.Horizontal; 

			// All four points are rebuilt for every label. The initial Y values set just below are
			// overwritten inside the loops.
			RectangleF visualBound = plot.ViewportBound;
			PointF downLeft = Point.Empty;
			PointF upLeft = Point.Empty;
			PointF upRight = Point.Empty;
			PointF downRight = Point.Empty;

			if(hori)
			{
				downLeft.Y = visualBound.Top;
				upLeft.Y = visualBound.Bottom;
				upRight.Y = visualBound.Top;
				if(!this.Interlaced)
				{
					for(int i=0;i<labels.Count;i++)
					{
						PointF wordPoint = plot.World2Screen(labels[i].Location);
						// downLeft and downRight sit on the front top and bottom edges of the
						// viewport. upLeft and upRight are the same two points pushed back by
						// MakeDepth, so the three lines trace the top wall, the back wall and the
						// bottom wall.
						downLeft.Y = upLeft.Y = visualBound.Top;
						upRight.Y = downRight.Y = visualBound.Bottom;
						downLeft.X = upLeft.X = upRight.X = downRight.X = wordPoint.X;

						upLeft = Graphics2D.MakeDepth(upLeft,depth);
						upRight = Graphics2D.MakeDepth(upRight,depth);

						if(wall.Top)
							g.DrawLine(pen,downLeft,upLeft);

						if(wall.Back)
							g.DrawLine(pen,upLeft,upRight);

						if(wall.Bottom)
							g.DrawLine(pen,upRight,downRight);
					}
				}
				else
				{
					// prevX keeps the previous line's back X and startX its front X. The band
					// polygons join this line's corners to those points.
					float prevX = 0;
					float startX = 0;
					Color brushColor = Color.FromArgb((int)this.MajorGrid.Alpha, this.AlternateColor);
					SolidBrush brush = new SolidBrush(brushColor);

					labels.SortbyValue();
					for(int i=0;i<labels.Count;i++)
					{
						PointF wordPoint = plot.World2Screen(labels[i].Location);
						downLeft.Y = upLeft.Y = visualBound.Top;
						upRight.Y = downRight.Y = visualBound.Bottom;
						downLeft.X = upLeft.X = upRight.X = downRight.X = wordPoint.X;

						upLeft = Graphics2D.MakeDepth(upLeft,depth);
						upRight = Graphics2D.MakeDepth(upRight,depth);

						if(i != 0 && (i % 2 == 0))
						{
							if(wall.Top)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Top);
								// The top-wall band reuses the current back Y for the previous
								// line's back corner, because MakeDepth shifts every point by the
								// same depth.
								g.FillPolygon(brush,
									new PointF[]{downLeft,upLeft,new PointF(prevX,upLeft.Y),new PointF(startX,downLeft.Y)});
							}

							if(wall.Back)
							{
								brush.Color = brushColor;
								g.FillPolygon(brush, 
									new PointF[]{upLeft,upRight,new PointF(prevX,upRight.Y),new PointF(prevX,upLeft.Y)});
							}

							if(wall.Bottom)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Bottom);
								g.FillPolygon(brush, 
									new PointF[]{upRight,downRight,new PointF(startX,downRight.Y),new PointF(prevX,upRight.Y)});
							}
						}

						if(wall.Top)
							g.DrawLine(pen,downLeft,upLeft);

						if(wall.Back)
							g.DrawLine(pen,upLeft,upRight);

						if(wall.Bottom)
							g.DrawLine(pen,upRight,downRight);

						// The previous line's front and back X values are kept so the next band's
						// polygons can join up to them.
						prevX = upLeft.X;
						startX = downLeft.X;
					}

					if(labels.Count % 2 == 0 && labels.Count > 1)
					{
						PointF back;
						PointF front;
						if(this.Inverted)
						{
							back = plot.World2Screen(labels[labels.Count - 1].Location);
							front = plot.World2Screen(labels[0].Location);
						}
						else
						{
							back = plot.World2Screen(labels[0].Location);
							front = plot.World2Screen(labels[labels.Count - 1].Location);
						}

						// back is the first sorted label. Its strip runs from the viewport's left
						// edge to that label on whichever walls are enabled.
						if(back.X > plot.ViewportBound.Left)
						{
							int outerStart = plot.ViewportBound.Left;
							RectangleF outerRect = RectangleF.FromLTRB(
								Math.Min(back.X,outerStart),
								downLeft.Y,
								Math.Max(back.X,outerStart),
								downRight.Y);

							if(wall.Top)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Top);
								g.FillPolygon(brush,
									new PointF[]
									{
										new PointF(outerRect.Left,outerRect.Top),
										new PointF(outerRect.Right,outerRect.Top),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Top), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Top), depth)
									});
							}

							if(wall.Back)
							{
								brush.Color = brushColor;

								g.FillPolygon(brush, 
									new PointF[]
									{
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Top), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Top),depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Bottom),depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Bottom), depth)
									});
							}

							if(wall.Bottom)
							{
								// The strips past the outermost labels on the bottom wall use the
								// Right shading, unlike the Bottom shading used for the bands
								// between labels.
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Right);
								g.FillPolygon(brush, 
									new PointF[]
									{
										new PointF(outerRect.Left,outerRect.Bottom),
										new PointF(outerRect.Right,outerRect.Bottom),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Bottom),depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Bottom), depth)
									});
							}
						}

						if(front.X < plot.ViewportBound.Right)
						{
							int outerStart = plot.ViewportBound.Right;
							RectangleF outerRect = RectangleF.FromLTRB(
								Math.Min(front.X,outerStart),
								downLeft.Y,
								Math.Max(front.X,outerStart),
								downRight.Y);

							if(wall.Top)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Top);
								g.FillPolygon(brush,
									new PointF[]
									{
										new PointF(outerRect.Left,outerRect.Top),
										new PointF(outerRect.Right,outerRect.Top),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Top), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Top), depth)
									});
							}

							if(wall.Back)
							{
								brush.Color = brushColor;
								g.FillPolygon(brush, 
									new PointF[]
									{
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Top), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Top),depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Bottom),depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Bottom), depth)
									});
							}

							if(wall.Bottom)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Right);
								g.FillPolygon(brush, 
									new PointF[]
									{
										new PointF(outerRect.Left,outerRect.Bottom),
										new PointF(outerRect.Right,outerRect.Bottom),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Bottom), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Bottom),depth)	
									});
							}
						}
					}

					brush.Dispose();
				}
			}
			else
			{
				if(!this.Interlaced)
				{
					for(int i=0;i<labels.Count;i++)
					{
						PointF wordPoint = plot.World2Screen(labels[i].Location);
						// Vertical lines run from the left wall at the viewport's left edge,
						// across the back wall, to the right wall at the viewport's right edge.
						downLeft.X = upLeft.X = visualBound.Left;
						upRight.X = downRight.X = visualBound.Right;
						downLeft.Y = upLeft.Y = upRight.Y = downRight.Y = wordPoint.Y;

						upLeft = Graphics2D.MakeDepth(upLeft,depth);
						upRight = Graphics2D.MakeDepth(upRight,depth);

						if(wall.Left)
							g.DrawLine(pen,downLeft,upLeft);

						if(wall.Back)
							g.DrawLine(pen,upLeft,upRight);

						if(wall.Right)
							g.DrawLine(pen,upRight,downRight);
					}
				}
				else
				{
					// prevY keeps the previous line's front Y and startY its back Y, for the band
					// polygons.
					float prevY = 0;
					float startY = 0;
					Color brushColor = Color.FromArgb((int)this.MajorGrid.Alpha, this.AlternateColor);
					SolidBrush brush = new SolidBrush(brushColor);

					labels.SortbyValue();
					for(int i=0;i<labels.Count;i++)
					{
						PointF wordPoint = plot.World2Screen(labels[i].Location);
						downLeft.X = upLeft.X = visualBound.Left;
						upRight.X = downRight.X = visualBound.Right;
						downLeft.Y = upLeft.Y = upRight.Y = downRight.Y = wordPoint.Y;

						upLeft = Graphics2D.MakeDepth(upLeft,depth);
						upRight = Graphics2D.MakeDepth(upRight,depth);

						if(i != 0 && (i % 2 == 0))
						{
							if(wall.Left)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Left);
								g.FillPolygon(brush,
									new PointF[]{downLeft,upLeft,
														new PointF(upLeft.X,startY),new PointF(downLeft.X,prevY)});
							}

							if(wall.Back)
							{
								brush.Color = brushColor;
								g.FillPolygon(brush, 
									new PointF[]{upLeft,upRight,new PointF(upRight.X,startY),
														new PointF(upLeft.X,startY)});
							}

							if(wall.Right)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Right);
								g.FillPolygon(brush, 
									new PointF[]{upRight,downRight,
														new PointF(downRight.X,prevY),new PointF(upRight.X,startY)});
							}
						}

						if(wall.Left)
							g.DrawLine(pen,downLeft,upLeft);

						if(wall.Back)
							g.DrawLine(pen,upLeft,upRight);

						if(wall.Right)
							g.DrawLine(pen,upRight,downRight);

						prevY = downLeft.Y;
						startY = upLeft.Y;
					}

					if(labels.Count % 2 == 0 && labels.Count > 1)
					{
						PointF back;
						PointF front;

						if(this.Inverted)
						{
							back = plot.World2Screen(labels[labels.Count - 1].Location);
							front = plot.World2Screen(labels[0].Location);
						}
						else
						{
							back = plot.World2Screen(labels[0].Location);
							front = plot.World2Screen(labels[labels.Count - 1].Location);
						}

						// The first sorted label's strip reaches to the viewport bottom, and the
						// last label's strip reaches to the viewport top.
						if(back.Y < plot.ViewportBound.Bottom)
						{
							int outerStart = plot.ViewportBound.Bottom;
							RectangleF outerRect = RectangleF.FromLTRB(
								downLeft.X,
								Math.Min(back.Y,outerStart),
								downRight.X,
								Math.Max(back.Y,outerStart));

							if(wall.Left)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Left);
								g.FillPolygon(brush,
									new PointF[]
									{
										new PointF(outerRect.Left,outerRect.Top),
										new PointF(outerRect.Left,outerRect.Bottom),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Bottom), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Top), depth)
									});
							}

							if(wall.Back)
							{
								brush.Color = brushColor;
								g.FillPolygon(brush, 
									new PointF[]
									{
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Top), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Top), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Bottom), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Bottom), depth)
									});
							}

							if(wall.Right)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Right);
								g.FillPolygon(brush, 
									new PointF[]
									{
										new PointF(outerRect.Right,outerRect.Top),
										new PointF(outerRect.Right,outerRect.Bottom),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Bottom), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Top), depth)
									});
							}
						}

						if(front.Y > plot.ViewportBound.Top)
						{
							int outerStart = plot.ViewportBound.Top;
							RectangleF outerRect = RectangleF.FromLTRB(
								downLeft.X,
								Math.Min(front.Y,outerStart),
								downRight.X,
								Math.Max(front.Y,outerStart));

							if(wall.Left)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Left);
								g.FillPolygon(brush,
									new PointF[]
									{
										new PointF(outerRect.Left,outerRect.Top),
										new PointF(outerRect.Left,outerRect.Bottom),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Bottom), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Top), depth)
									});
							}

							if(wall.Back)
							{
								brush.Color = brushColor;
								g.FillPolygon(brush, 
									new PointF[]
									{
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Top), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Top), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Bottom), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Left, outerRect.Bottom), depth)
									});
							}

							if(wall.Right)
							{
								brush.Color = Wall.GetSideColor(brushColor,WallSide.Right);
								g.FillPolygon(brush, 
									new PointF[]
									{
										new PointF(outerRect.Right,outerRect.Top),
										new PointF(outerRect.Right,outerRect.Bottom),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Bottom), depth),
										Graphics2D.MakeDepth(new PointF(outerRect.Right, outerRect.Top), depth)
									});
							}
						}
					}

					brush.Dispose();
				}
			}

			// The pen is shared by all branches and disposed once at the end; each interlaced
			// branch disposes its own brush.
			pen.Dispose();
		}
		#endregion

		#region Overriding Methods

		/// <summary>
		/// Unlike SetDataBound, this does not guard against a zero width or height. An empty
		/// dataBound makes XUnitScale infinite, or NaN when Max equals Min. boundRect is built only
		/// for logging.
		/// </summary>
		protected override void OnScaleChanged(EventArgs e)
		{
			MDebug.Log(" (AdditionalAxis) Pre OnScaleChanged " + this.dataBound.ToString());
			// The base handler runs before XUnitScale is recomputed from the new Max and Min.
			base.OnScaleChanged(e);
			RectangleF boundRect = this.dataBound;
			if(this.AxisType == AxisTypes.Horizontal)
			{
				boundRect = RectangleF.FromLTRB((float)this.Min, boundRect.Top,
					(float)this.Max, boundRect.Bottom);
				this.XUnitScale = (double)(this.Max - this.Min) / this.dataBound.Width;
			}
			else
			{
				boundRect = RectangleF.FromLTRB(boundRect.Left, (float)this.Min,
					boundRect.Right, (float)this.Max);
				this.XUnitScale = (double)(this.Max - this.Min) / this.dataBound.Height;
			}

			MDebug.Log(" (AdditionalAxis) Post OnScaleChanged " + boundRect.ToString());
			// The style change is raised after XUnitScale is updated, so a redraw sees the new
			// scale.
			this.OnStyleChanged(e);
		}

		protected override void OnScaleTypeChanged(AxisScaleEventArgs e)
		{
			base.OnScaleTypeChanged (e);

			if(this.ScaleType != AxisScaleTypes.Normal)
			{
				ScaleInfo scaleInfo = null;
				// PrepareScale takes the new scale type from the event arguments and the range
				// from the data bound's edges, as GenerateLabel's default branch does.
				if(this.AxisType == AxisTypes.Horizontal)
					scaleInfo = this.ScaleManager.PrepareScale(this.labelType, e.ScaleType, 
						this.Logbase, dataBound.Right, dataBound.Left, this.FitBorder);
				else
					scaleInfo = this.ScaleManager.PrepareScale(this.labelType, e.ScaleType, 
						this.Logbase, dataBound.Bottom, dataBound.Top, this.FitBorder);

				// Auto-fills Max, Min and StepScale only when all three are still zero, so a scale
				// the user has already set survives a scale-type change. Layout is suspended so
				// the three assignments raise a single OnScaleChanged.
				if(this.Max == 0 && this.Min == 0 && this.StepScale == 0)
				{
					this.SuspendLayout();
					this.Max = (decimal)scaleInfo.Stop;
					this.Min = (decimal)scaleInfo.Start;
					this.StepScale = scaleInfo.Scale;
					this.ResumeLayout(false);

					// This explicit call recomputes XUnitScale from the freshly filled Max and
					// Min.
					this.OnScaleChanged(EventArgs.Empty);
				}
			}

			// The style change is raised for every scale type, including Normal, where no scale is
			// prepared.
			this.OnStyleChanged(EventArgs.Empty);

		}
		#endregion

		#region private field
		/// <summary>
		/// The rectangle passed to SetDataBound. MapValue offsets positions by its X or Y, and
		/// GenerateLabel falls back to its edges as the range.
		/// </summary>
		RectangleF dataBound;

		private AxisLabelTypes labelType;
		private StringLabelTypes stringLabelType;
		private string [] stringLabels;

		private ScaleManager scaleManager;
		/// <summary>
		/// Written by PreRenderInfo and read by the tick-mark label methods for their layout.
		/// </summary>
		private AxisSpaceInfo spaceInfo;
		private RectangleF bound;
		private DateTime startDateTime;
		private TimeSpan timeSpan;

		private DefaultDateTimeIncrease dateTimeIncrease;
		private double xUnitScale;
		/// <summary>
		/// Exponent bounds for the log mapping. They stay zero until PreRenderInfo runs on a Log
		/// scale, so MapValue should follow PreRenderInfo there.
		/// </summary>
		private double logMin;
		private double logMax;
		#endregion
	}
}
