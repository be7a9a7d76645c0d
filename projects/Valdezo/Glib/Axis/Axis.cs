/*
 * Models one chart axis. It holds the data range the axis covers and an AxisStyle, turns that
 * range into tick labels, measures the space the labels and title need, and draws the axis line,
 * tick marks, labels and title onto a Graphics. The intended order is PreRenderInfo first: it
 * builds labels, raises AxisDataBoundChanged with the range the computed scale spans, and stores
 * the measured AxisSpaceInfo. The caller then sets Bound and calls DrawAxis and DrawTickMarkLabel,
 * whose label placement reads that stored SpaceInfo. Changes on the bound style are relayed
 * outward through StyleChanged, Invalidated, PositionChanged and AxisDataBoundChanged.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Axis.Label;
using Valdezo.Glib.Container.Layout;
using Valdezo.Utils.Debug;
using System.Windows.Forms;
namespace Valdezo.Glib.Axis
{
	/// <summary>
	/// Subclasses can override Style, Side, BindAxisStyle, PreRenderInfo and the four per-side
	/// label drawing methods; every other member reads the same single style instance through the
	/// Style property.
	/// </summary>
	public class Axis
	{
		#region Public Event

		/// <summary>
		/// Raised by OnStyleChanged when Style is replaced or the bound style reports a change;
		/// Invalidated always follows it.
		/// </summary>
		public event EventHandler StyleChanged;

		/// <summary>
		/// Always raised with EventArgs.Empty, whatever argument OnInvalidated receives.
		/// </summary>
		public event EventHandler Invalidated;

		/// <summary>
		/// Carries the data rectangle produced by scale calculation; raised from
		/// GenerateLabel(false), the scale change handler and the scale type change handler.
		/// </summary>
		public event AxisDataBoundEventHandler AxisDataBoundChanged;

		/// <summary>
		/// Forwarded from the style's PositionChanged with this axis as sender.
		/// </summary>
		public event EventHandler PositionChanged;

		#endregion

		#region Internal Fields

		/// <summary>
		/// Gap added after the tick extent, only when some tick mark reaches outward (see
		/// MaxTickMarkWidth).
		/// </summary>
		internal const Int32 TICKMARK_LABEL_SPACE  = 2; // pixels
		/// <summary>
		/// Added after the measured title height in PreRenderInfo.
		/// </summary>
		internal const Int32 TITLE_SPACE  = 4; // pixels

		#endregion
		
		#region Private Fields

		/// <summary>
		/// Data range in world coordinates: a horizontal axis reads Left..Right as min..max, a
		/// vertical axis reads Top..Bottom.
		/// </summary>
		private RectangleF        dataBound;
		private AxisLabelTypes    labelType;
		private AxisStyle         style;
		private StringLabelTypes  stringLabelType;
		private string[]          stringLabels;		
		
		/// <summary>
		/// Created lazily by the ScaleManager property; code should go through that property rather
		/// than this field.
		/// </summary>
		private ScaleManager      scaleManager; 
		/// <summary>
		/// Result of the last PreRenderInfo; the label drawing methods read OverlappedType,
		/// LabelWidth and TruncatedSize from it.
		/// </summary>
		private AxisSpaceInfo     spaceInfo;
		/// <summary>
		/// Screen rectangle given to the axis by the caller before drawing; the axis line, tick
		/// marks and title are placed on its edges.
		/// </summary>
		private RectangleF                 
			                      bound;
		#endregion

		#region Constructors & Destructor
		
		/// <summary>
		/// The data range stays at its default until the public constructor or SetDataBound assigns
		/// one.
		/// </summary>
		protected Axis() 
		{
			this.labelType = AxisLabelTypes.ValueLabel;
			this.stringLabelType = StringLabelTypes.Default;
		}

		public Axis( RectangleF dataBound ) : this() 
		{
			this.dataBound = dataBound;			
		}
		#endregion
	
		#region Public properties

		/// <summary>
		/// The getter creates and binds a default style on first use. The setter unbinds the old
		/// style, binds the new one and raises StyleChanged, which also raises Invalidated.
		/// Assigning the instance already held does nothing.
		/// </summary>
		public virtual AxisStyle Style 
		{
			get 
			{ 
				if( style == null )
				{
                    style = new AxisStyle();
					// The field is set before binding, so BindAxisStyle, which reads Style, gets
					// this instance instead of creating another.
					BindAxisStyle();
				}
				return style;
			}
			set 
			{
				if( style != value ) 
				{
					// Unsubscribing first stops the old style's events from still reaching this
					// axis after replacement.
					if( style != null )
						UnbindAxisStyle( style );
					style = value;
					BindAxisStyle();
					OnStyleChanged( EventArgs.Empty );
				}
			}
		}
		#endregion

		#region Internal, Protected properties

		/// <summary>
		/// Used by GenerateLabel only when StringLabelType is not Default and the array holds at
		/// least one entry.
		/// </summary>
		internal String[] StringLabels 
		{
			get { return stringLabels; }
			set { stringLabels = value; }
		}
		internal StringLabelTypes StringLabelType 
		{
			get { return stringLabelType; }
			set { stringLabelType = value; }
		}
		/// <summary>
		/// The setter raises Invalidated only when Equals reports a different value, so a repeated
		/// PreRenderInfo with the same measurements raises nothing.
		/// </summary>
		internal AxisSpaceInfo SpaceInfo 
		{
			get 
			{ 
				return spaceInfo; 
			}
			set 
			{ 
				if( !spaceInfo.Equals( value ) ) 
				{
					spaceInfo = value; 
					OnInvalidated( EventArgs.Empty );
				}
			}
		}

		/// <summary>
		/// Horizontal axes map Near to Bottom, Far to Top and any other position to VerticalInside.
		/// Vertical axes map Near to Left, Far to Right and any other position to HorizontalInside.
		/// Drawing, tick direction and title placement all switch on this value.
		/// </summary>
		protected virtual AxisSide Side
		{
			get 
			{				
                bool        axisIsHorizontal   = Style.AxisType == AxisTypes.Horizontal;
				AxisPosition  axisPosition     = Style.Position;

                if( axisIsHorizontal ) 
				{    // Size of the x axis is vertical
					switch( axisPosition ) 
					{
						case AxisPosition.Near: return AxisSide.Bottom;
						case AxisPosition.Far:  return AxisSide.Top;
						default:                return AxisSide.VerticalInside;
					}		
				} 
				else 
				{
					switch( axisPosition ) 
					{ 
						case AxisPosition.Near: return AxisSide.Left;
						case AxisPosition.Far:  return AxisSide.Right;
						default:                return AxisSide.HorizontalInside;
					}
				}
			}
		}

		internal AxisLabelTypes LabelType 
		{
			get { return labelType; }
			set { labelType = value; }
		}
		/// <summary>
		/// Read-only here; SetDataBound and AxisStyleScaleChanged are the members that change the
		/// field.
		/// </summary>
		protected RectangleF DataBound 
		{
			get { return dataBound; }
		}
		/// <summary>
		/// Must be assigned before DrawAxis or DrawTickMarkLabel, since every screen position of
		/// the line, ticks and title comes from it.
		/// </summary>
		internal RectangleF Bound 
		{ 			
			get { return bound; }
			set { bound = value; }
		}
		#endregion
		
		#region Public methods

		/// <summary>
		/// Replaces the range only. It raises no event and no invalidation, so the caller is
		/// responsible for redrawing.
		/// </summary>
		public void SetDataBound( RectangleF dataBound )
		{
			MDebug.Log( " (Axis) SetDataBound: " + dataBound.ToString() );
			this.dataBound = dataBound;
		}
		#endregion
		
		#region Private methods

		/// <summary>
		/// Lazily creates the shared ScaleManager on first access and reuses it afterward.
		/// </summary>
		private ScaleManager ScaleManager 
		{ 
			get 
			{
				if( scaleManager == null )
					scaleManager = new ScaleManager();
				return scaleManager;
			} 
		}
        /// <summary>
        /// expreimental
        /// </summary>
        /// <param name="value">input</param>
        public double MapValue(double value)
        {
            // Value labels pass through unchanged on non-log scales and go through GetLogValue on
            // a log scale, so base 10 turns 100 into 2. String labels add 1 when FitBorder is
            // false, so 3 becomes 4, and stay unchanged when it is true.
            if (LabelType == AxisLabelTypes.ValueLabel)
            {
                if (Style.ScaleType != AxisScaleTypes.Log)
                    return value;
                else
                    return GetLogValue(value);
            }
            else  // String Label
            {
                if (!Style.FitBorder) // When FitBorder is false, shift to the middle of the region
                    return value + 1;
                else                                
                    return value;                
            }
        }
        /// <summary>
        /// Throws for base 0 or 1. Zero and negative inputs return 0 without throwing, which is the
        /// same result as input 1. Base 2 with input 8 gives 3, and input -5 gives 0.
        /// </summary>
        private double GetLogValue(double input)
        {
            if (Style.Logbase == 0 || Style.Logbase == 1)
                throw new System.ArithmeticException("Can't calculate logbase equal 0 or 1");

            if (input <= 0)         
                return 0;               
            else // input > 0
            {
                double temp = 0.0;
                temp = Math.Log(input, Style.Logbase);
                // Math.Log yields NaN, for example with a negative base, or infinity for some
                // bases; both are turned into an exception naming the input.
                if (Double.IsInfinity(temp) || Double.IsNaN(temp))
                    throw new ArithmeticException("The data value " +
                        input + " can't convert to logbase value.");
                return temp;
            }
        }
		/// <summary>
		/// Test mode: builds the labels without raising AxisDataBoundChanged; DrawTickMarkLabel
		/// uses this form.
		/// </summary>
		internal AxisLabels GenerateLabel() 
		{
            return GenerateLabel(true);
		}

        /// <summary>
        /// Takes the range from dataBound when DefaultScale is set or the scale type is None, and
        /// otherwise from Style.Min and Style.Max. It computes a ScaleInfo, then picks a builder:
        /// custom labels first, then string labels, then by label type. With test false, most
        /// branches report the scale's Start..Stop as the new data range. A label type other than
        /// Numeric, Value or DateTime returns null.
        /// </summary>
        protected AxisLabels GenerateLabel( bool test )
        {
            ScaleInfo scaleInfo = null;
            double max, min;
            // Example: a horizontal axis with dataBound X=10 and Width=90 gives min 10 and max
            // 100; a vertical axis uses Top as min and Bottom as max.
            if (Style.DefaultScale || Style.ScaleType == AxisScaleTypes.None)
            {
                if (Style.AxisType == AxisTypes.Horizontal)
                {
                    max = dataBound.Right;
                    min = dataBound.Left;
                }
                else
                {
                    max = dataBound.Bottom;
                    min = dataBound.Top;
                }                

            }
            else
            {
                max = (double)Style.Max;
                min = (double)Style.Min;
            }
            scaleInfo = ScaleManager.CalculateScale(
					this.labelType,
					Style.ScaleType,
                    max,
                    min,
                    Style.StepScale,
					Style.Logbase,
					Style.FitBorder);
            
            AxisLabels result = null;
            // Custom labels win over all other kinds, and this branch never raises
            // AxisDataBoundChanged, even when test is false.
            if (Style.CustomLabel.Visible)
            {
                result = new CustomLabelBuilder(scaleInfo, Style, 
                    Style.CustomLabel.Items,
                    dataBound, Style.FitBorder).GetInstance();
            }
            else if (StringLabelType != StringLabelTypes.Default &&
                StringLabels != null && StringLabels.Length > 0)
            {                            
                result = new StringLabelBuilder(scaleInfo, Style, StringLabels,
                    dataBound, Style.FitBorder).GetInstance();
                                
                // Only PreRenderInfo calls this with test false within this class.
                if (!test)
                {
                    if (Style.AxisType == AxisTypes.Horizontal)
                    {
                        // The local rectangle shadows the field, which stays unchanged; only the
                        // event receives the new range, and the cross dimension is kept. Example:
                        // Start 0, Stop 120, field Y=5, Bottom=50 gives the rectangle
                        // (0,5)-(120,50).
                        RectangleF dataBound = RectangleF.FromLTRB((float)scaleInfo.Start, this.dataBound.Y,
                            (float)scaleInfo.Stop, this.dataBound.Bottom);
                        OnDataBoundChanged(new DataBoundEventArgs(dataBound, Style.AxisType, Style.ScaleType));
                        
                    }
                    else
                    {
                        RectangleF dataBound = RectangleF.FromLTRB(this.dataBound.X, (float)scaleInfo.Start,
                            this.dataBound.Right, (float)scaleInfo.Stop);
                        OnDataBoundChanged(new DataBoundEventArgs(dataBound, Style.AxisType, Style.ScaleType));                        
                    }                    
                }

            }
            else
            {
                switch (LabelType)
                {
                    case AxisLabelTypes.NumericLabel:
                    case AxisLabelTypes.ValueLabel:				
                        if (Style.ScaleType == AxisScaleTypes.Log)
                        {
                            // Log scales use their own builder and, with test false, report the
                            // range differently from the linear branches below.
                            AxisLabelBuilder aking = new LogarithmLabelBuilder(scaleInfo, Style, dataBound);
                            result = aking.GetInstance();
                            if (!test)
                            {
                                if (Style.AxisType == AxisTypes.Horizontal)
                                {
                                    // Start and Stop pass through ScaleManager.Log2Power, with
                                    // false for the start and true for the stop. The rectangle is
                                    // then built from the start plus a size of stop minus start,
                                    // instead of from FromLTRB. The event states
                                    // AxisScaleTypes.Log explicitly.
                                    RectangleF dataBound = new RectangleF((float)ScaleManager.Log2Power(Style.Logbase, scaleInfo.Start, false), 
                                        this.dataBound.Y, 
                                        (float)(ScaleManager.Log2Power(Style.Logbase, scaleInfo.Stop, true) - 
                                                ScaleManager.Log2Power(Style.Logbase, scaleInfo.Start, false)), this.dataBound.Height);
                                    OnDataBoundChanged(new DataBoundEventArgs(dataBound, Style.AxisType, AxisScaleTypes.Log));
                                }
                                else
                                {
                                    RectangleF dataBound = new RectangleF(this.dataBound.X, 
                                        (float)ScaleManager.Log2Power(Style.Logbase, scaleInfo.Start, false), this.dataBound.Width,
                                        (float)(ScaleManager.Log2Power(Style.Logbase, scaleInfo.Stop, true) - 
                                                ScaleManager.Log2Power(Style.Logbase, scaleInfo.Start, false)));
                                    OnDataBoundChanged(new DataBoundEventArgs(dataBound, Style.AxisType, AxisScaleTypes.Log));
                                }   
                            }
                        }
                        else // Default Linear
                        {
                            // Linear numeric labels report Start..Stop along the axis direction,
                            // the same way the string label branch does.
                            result = new NumbericLabelBuilder(scaleInfo, Style, dataBound).GetInstance();
                            if (!test)
                            {
                                if (Style.AxisType == AxisTypes.Horizontal)
                                {
                                    RectangleF dataBound = RectangleF.FromLTRB((float)scaleInfo.Start, this.dataBound.Y,
                                        (float)scaleInfo.Stop, this.dataBound.Bottom);
                                    OnDataBoundChanged(new DataBoundEventArgs(dataBound, Style.AxisType, Style.ScaleType));
                                    
                                }
                                else
                                {
                                    RectangleF dataBound = RectangleF.FromLTRB(this.dataBound.X, (float)scaleInfo.Start,
                                        this.dataBound.Right, (float)scaleInfo.Stop);
                                    OnDataBoundChanged(new DataBoundEventArgs(dataBound, Style.AxisType, Style.ScaleType));                        
                                }                                 
                            }
                        }
                        break;								
                    case AxisLabelTypes.DateTimeLabel:                    
                        // AutoIncrease is set on the scale before the date-time builder reads it;
                        // no other label kind sets it here.
                        scaleInfo.AutoIncrease = true;						
						result = new DateTimeLabelBuilder(scaleInfo, Style, dataBound).GetInstance();
                        if (!test)
                        {
                            if (Style.AxisType == AxisTypes.Horizontal)
                            {
                                RectangleF dataBound = RectangleF.FromLTRB((float)scaleInfo.Start, this.dataBound.Y,
                                    (float)scaleInfo.Stop, this.dataBound.Bottom);
                                OnDataBoundChanged(new DataBoundEventArgs(dataBound, Style.AxisType, Style.ScaleType));
                                
                            }
                            else
                            {
                                RectangleF dataBound = RectangleF.FromLTRB(this.dataBound.X, (float)scaleInfo.Start,
                                    this.dataBound.Right, (float)scaleInfo.Stop);
                                OnDataBoundChanged(new DataBoundEventArgs(dataBound, Style.AxisType, Style.ScaleType));                        
                            } 
                        }
						break;
                }
            }
            return result;
        }

		/// <summary>
		/// Outward reach of the tick marks. Outside counts the full width, Cross counts half, and
		/// Inside or None counts nothing. The larger of the major and minor reach gets
		/// TICKMARK_LABEL_SPACE added, unless both are zero. Example: major Cross with width 6
		/// gives 3, minor Outside with width 2 gives 2, so the result is 3 + 2 = 5.
		/// </summary>
		private double MaxTickMarkWidth() 
		{
			double tickLenth = 0;
			double tickLength = 0;            
			if( Style.MajorTickMark == TickMark.Outside ) 
				tickLenth = Style.MajorTickMarkWidth;
			else if( Style.MajorTickMark == TickMark.Cross ) 
				tickLenth = Style.MajorTickMarkWidth / 2.0f;
			if( Style.MinorTickMark == TickMark.Outside ) 
				tickLength = Style.MinorTickMarkWidth;
            else if (Style.MinorTickMark == TickMark.Cross)
				tickLength = Style.MinorTickMarkWidth / 2.0f;
			
			double maxTickLength = Math.Max( tickLenth , tickLength );
			if( maxTickLength != 0 ) 
				return maxTickLength + TICKMARK_LABEL_SPACE;
			else
				return 0;			
		}		
		/// <summary>
		/// Computes the depth the axis needs across its length: tick reach plus label depth plus
		/// title height and spacing. It also chooses an overlap strategy and stores both in
		/// SpaceInfo, which may raise Invalidated. Labels are built with test false, so
		/// AxisDataBoundChanged fires here. Label depth stays 0 unless labels are visible and plot
		/// is a Graphics2D.
		/// </summary>
		public virtual AxisSpaceInfo PreRenderInfo( Plot plot, Graphics g, RectangleF testBound)
		{
			MDebug.Log(" (Axis) PreRenderInfo ");
			// Calcalate the offset of tick mark
			double tickMarkDepth;
			
			bool isHorizontal = (Style.AxisType == AxisTypes.Horizontal );
            // Never reassigned in this method, so AxisSpaceInfo always receives false here.
            bool isRotate = false;
            
			AutoLabelTypes	overlapType      = AutoLabelTypes.NotOverlapped;
            // Filled only by the horizontal overlap detector; vertical axes leave it empty.
            SizeF           truncatedSize    = Size.Empty;
            float           labelWidth       = 0;			
			string          maxString        = string.Empty;

			tickMarkDepth = MaxTickMarkWidth();
            AxisLabels labels = null;
            if (Style.LabelStyle.Visible)
                labels = GenerateLabel(false);
            double labelDepth = 0;
            if (labels != null && plot is Graphics2D)
            {                              
                // Calculate the overlapped type automatically
                if (Style.CustomLabelFormat == null)
                    maxString = labels.GetMaxString(Style.LabelFormat);
                else
                    maxString = labels.GetMaxString(Style.CustomLabelFormat);

                float labelAngle = Style.LabelStyle.LabelAngle;
                
                // Size of the widest label string once rotated to the style's label angle.
                SizeF singleMaxStringSize = Graphics2D.GetCircleStringSize(g,
                    maxString, Style.LabelStyle.LabelFont, labelAngle);
                // Approximately
                labelWidth = singleMaxStringSize.Height;
                // LabelWidth holds the rotated height; the draw methods use it as the offset that
                // separates staggered rows.
                if( isHorizontal )
                    labelDepth = singleMaxStringSize.Height;
                else
                    labelDepth = singleMaxStringSize.Width;
                
                // A style-forced stagger needs two rows of labels, hence double depth.
                if( Style.LabelStyle.Staggered ) 
                    labelDepth *= 2.0;          
      
                // The else belongs to the inner isHorizontal test, so log scales skip both
                // detectors and stay NotOverlapped.
                if (!Style.ScaleType.Equals(AxisScaleTypes.Log))
                    if( isHorizontal ) 
                    overlapType = ScaleManager.DetectedHorizontalOverlap(plot, g, labels, 
                    Style.LabelFormat, Style.LabelStyle, out truncatedSize);
				    else
                    overlapType = ScaleManager.DetectedVerticalOverlap(plot, g, labels, 
                    Style.LabelFormat, Style.LabelStyle );
                
                // The detected stagger doubles the depth again, so with LabelStyle.Staggered also
                // set a 12-pixel label ends at 48. Each rotated or truncated case below replaces
                // the depth outright instead.
                if( overlapType == AutoLabelTypes.Staggered ) 
                    labelDepth = labelDepth * 2;
				else if( overlapType == AutoLabelTypes.Rotate45 ) 
				{
					// The string is re-measured at 45 degrees, taking the height for a horizontal
					// axis and the width for a vertical one.
					if( isHorizontal ) 
					{
						labelDepth = Graphics2D.GetCircleStringSize(g,
							maxString, Style.LabelStyle.LabelFont, 45).Height;
					} 
					else 
					{
						labelDepth = Graphics2D.GetCircleStringSize(g,
							maxString, Style.LabelStyle.LabelFont, 45).Width;
					}
				}
				else if( overlapType == AutoLabelTypes.Rotate90)
				{
                    // Both the stagger offset and the depth take the width of the string measured
                    // at the style angle.
                    labelWidth = singleMaxStringSize.Width;
                    labelDepth = singleMaxStringSize.Width;
				} 
				else if( overlapType == AutoLabelTypes.StaggeredRotate90 )
				{
                    // The width is measured with no rotation and doubled to make room for two
                    // staggered rows.
                    labelWidth = g.MeasureString(maxString, Style.LabelStyle.LabelFont).Width;
					labelDepth = labelWidth * 2;
				} 
                else if (overlapType == AutoLabelTypes.Truncated) 
                {
                    // The truncated size comes from DetectedHorizontalOverlap; the staggered form
                    // below doubles only the depth.
                    labelDepth = truncatedSize.Height;
                    labelWidth = truncatedSize.Height;
                }      
                else if (overlapType == AutoLabelTypes.TruncatedStaggered) 
                {
                    labelDepth = truncatedSize.Height * 2;
                    labelWidth = truncatedSize.Height;
                }                
            }
			// Tick reach and label depth are added together; the title, when shown, adds to this
			// below.
			tickMarkDepth = (double)(tickMarkDepth + labelDepth);
			
			// Title height comes from MeasureString on the title text and font, then TITLE_SPACE
			// is added.
			if( Style.TitleStyle.Visible ) 
			{
				// Calcalate title size				
				tickMarkDepth += g.MeasureString(Style.TitleStyle.Text, Style.TitleStyle.Font).Height + TITLE_SPACE;
			}

			// Horizontal axes pass the truncated size. Vertical axes estimate the label width as
			// character count times 0.6 of the font height, so "1000" with a 15-pixel font gives 4
			// × 9 = 36.
			if( isHorizontal ) 
                SpaceInfo = new AxisSpaceInfo( 
					(float)tickMarkDepth ,
					labelWidth, 
					maxString, 
					isRotate, 
					this.Side, overlapType, truncatedSize );
			else 
				SpaceInfo = new AxisSpaceInfo( 
					(float)tickMarkDepth, 
					maxString.Length * (Style.LabelStyle.LabelFont.Height * 0.6f),
					maxString, isRotate, this.Side, overlapType );						
			return SpaceInfo;
		}
		/// <summary>
		/// Draws only the major tick mark at location, against the edge of bound that faces the
		/// plot: top for Bottom, bottom for Top, right for Left and left for Right. Inside points
		/// toward the plot, Outside away from it, and Cross straddles the edge. With None or a zero
		/// width, start and end stay empty and nothing is drawn.
		/// </summary>
		private void DrawTickMark( Graphics g, PointF location, RectangleF bound, AxisSide side ) 
		{	                
			Pen   tickMarkPen = new Pen( Style.Color );
            tickMarkPen.Alignment = PenAlignment.Center;

			PointF start = Point.Empty;
			PointF end   = Point.Empty;

			bool Inside  = Style.MajorTickMark == TickMark.Inside;
			bool Outside = Style.MajorTickMark == TickMark.Outside;
			bool Cross   = Style.MajorTickMark == TickMark.Cross;

			float len = Style.MajorTickMarkWidth;
			
			if( Style.MajorTickMark != TickMark.None 
				&& len != 0 )
			{
				switch( side ) 
				{
					case AxisSide.Bottom: 
					case AxisSide.VerticalInside:
						if( Inside ) 
						{
							// Example: bound.Y=200 and len 6 give Inside 194..200, Outside
							// 200..206 and Cross 197..203.
							start = new PointF( location.X, bound.Y - len );
							end   = new PointF( start.X, bound.Y );
						} 
						else if( Outside ) 
						{
							start = new PointF( location.X, bound.Y );
							end   = new PointF( start.X, bound.Y + len );				
						} 
						else if( Cross ) 
						{
							start  = new PointF( location.X, bound.Y - len / 2.0f );
							end    = new PointF( start.X, bound.Y + len / 2.0f );
						}
						break;
					case AxisSide.Top:
						if( Inside ) 
						{
							// Mirror of the bottom case: the edge is bound.Bottom and Inside
							// extends downward.
							start = new PointF( location.X, bound.Bottom );
							end   = new PointF( start.X, bound.Bottom + len );
						} 
						else if( Outside ) 
						{
							start = new PointF( location.X, bound.Bottom - len );
							end   = new PointF( start.X, bound.Bottom );				
						} 
						else if( Cross ) 
						{
							start  = new PointF( location.X, bound.Bottom - len / 2.0f );
							end    = new PointF( start.X, bound.Bottom + len / 2.0f );
						}
						break;
					case AxisSide.Left:
						if( Inside ) 
						{
							// The edge is bound.Right; Inside extends right toward the plot and
							// Outside extends left.
							start = new PointF( bound.Right, location.Y );
							end   = new PointF( bound.Right + len, location.Y );
						}
						else if( Outside ) 
						{
							start = new PointF( bound.Right, location.Y );
							end   = new PointF( bound.Right - len, location.Y );
						} 
						else if( Cross ) 
						{
							start  = new PointF( bound.Right - len / 2.0f, location.Y );
							end    = new PointF( bound.Right + len / 2.0f, location.Y );
						}
						break;
					case AxisSide.Right:
					case AxisSide.HorizontalInside:
						if( Inside ) 
						{
							// The edge is bound.Left; Inside extends left toward the plot and
							// Outside extends right.
							start = new PointF( bound.Left, location.Y );
							end   = new PointF( bound.Left - len, location.Y );
						} 
						else if( Outside ) 
						{
							start = new PointF( bound.Left, location.Y );
							end   = new PointF( bound.Left + len, location.Y );
						} 
						else if( Cross ) 
						{
							start = new PointF( bound.Left - len / 2.0f, location.Y );
							end   = new PointF( bound.Left + len / 2.0f, location.Y );
						}
						break;
				}
			}

			// Equal points mean no tick was chosen, so the line is skipped, and the pen is
			// disposed either way.
			if( !start.Equals( end ) )
				g.DrawLine( tickMarkPen, start, end );
			tickMarkPen.Dispose();

		}
		/// <summary>
		/// Draws one line along the edge of Bound that faces the plot, using the style's color,
		/// thickness, caps and dash style. An invisible style draws nothing.
		/// </summary>
		public void DrawAxis( Graphics g ) 
		{
			if( !Style.Visible ) 
				return;
			AxisSide side = Side;

            Color color = Style.Color;
			Pen pen = new Pen( color );
			pen.Width	  = (float)Style.Thickness;
			pen.StartCap  = Style.StartCapStyle;
			pen.EndCap	  = Style.EndCapStyle;
            pen.DashStyle = Style.DashStyle;

            PointF  start  = PointF.Empty;
            PointF end    = PointF.Empty;
            	
			// The line is drawn inside a graphics container that is closed before the pen is
			// disposed.
			GraphicsContainer container = g.BeginContainer();		
            
            switch( side ) 
			{
				case AxisSide.Bottom: 
				case AxisSide.VerticalInside:
					start = Bound.Location;
					end   = new PointF( Bound.Right, start.Y );
					break;
				case AxisSide.Top:
					start = new PointF( Bound.Left, Bound.Bottom );
					end   = new PointF( Bound.Right, start.Y );
					break;
				case AxisSide.Left:				
					start = new PointF( Bound.Right, Bound.Top );
					end   = new PointF( start.X, Bound.Bottom );
					break;
				case AxisSide.Right:
				case AxisSide.HorizontalInside:
					start = new PointF( Bound.Left, Bound.Top ); 
					end   = new PointF( start.X, Bound.Bottom );
					break;
			}          
			// Draw this axis
			if( !start.Equals(end) )
            	g.DrawLine( pen, start, end );							

            g.EndContainer( container );
            pen.Dispose();

		}
		/// <summary>
		/// Builds labels in test mode, so no data-bound event fires, sorts them by value and sends
		/// them to the drawer for the current side. The title is drawn even when no labels were
		/// produced. Placement depends on the SpaceInfo left by PreRenderInfo.
		/// </summary>
		public void DrawTickMarkLabel( Plot ploter, Graphics g ) 
		{
			if( !Style.Visible ) 
				return;

			// The labels are built again here, rather than reused from PreRenderInfo.
			AxisLabels labels = GenerateLabel();
			if( labels != null ) 
            {
                AxisSide side = Side;               
                labels.SortbyValue();
                switch( side ) 
			    {
				    case AxisSide.Left:													
                        DrawLeftSideTickMarkLabel( ploter, g, labels, AxisSide.Left );
                        break;
				    case AxisSide.Right: 
				    case AxisSide.HorizontalInside:
                        DrawRightSideTickMarkLabel( ploter, g, labels, side );
                        break;                
				    case AxisSide.Bottom:
				    case AxisSide.VerticalInside:
                        DrawBottomSideTickMarkLabel( ploter, g, labels, side );
                        break;
				    case AxisSide.Top:		
                        DrawTopSideTickMarkLabel( ploter, g, labels, AxisSide.Top );
                        break;
			    }
            }
			DrawAxisTitle( g );			         
		}
		
		/// <summary>
		/// For each label: the world position is converted to screen, the tick is drawn, and the
		/// label is anchored at Bound.Right minus the tick reach. Labels are right-aligned and
		/// vertically centered. When staggered, even-index labels move left by LabelWidth. Example:
		/// Right 80, reach 5, LabelWidth 12 gives x 75 for odd labels and 63 for even ones. Ticks
		/// are drawn even when the label text is hidden.
		/// </summary>
		protected virtual void DrawLeftSideTickMarkLabel( Plot plot, Graphics g, AxisLabels labels, AxisSide side ) 
		{
			if( labels == null ) return;
			
			PointF location;
			Font  font			= Style.LabelStyle.LabelFont;
			float labelAngle    = Style.LabelStyle.LabelAngle;
			
			bool flippedText    = Style.LabelStyle.FlippedText;

			float tickMarkLength = (float)MaxTickMarkWidth();
            float axisLocation = Bound.Right;            			
            
			for( int i = 0; i < labels.Count; i++ ) 
			{              		
                // Only the screen Y is kept from this point; X is replaced by the axis anchor
                // right after the tick is drawn.
                location = (PointF)plot.World2Screen( labels[i].Location );
                
                DrawTickMark( g, location, Bound, side );
                
                location.X = axisLocation  - tickMarkLength;
                // Stagger those label if needed
                if( SpaceInfo.OverlappedType == AutoLabelTypes.Staggered ||
                    Style.LabelStyle.Staggered) 
				{
					if( i % 2 == 0 ) 
						location.X = location.X - SpaceInfo.LabelWidth;
				}
                
                // Draw axis labels
                if( Style.LabelStyle.Visible &&
                    labels[i].Enable && 
                    Style.LabelStyle.LabelColor != Color.Transparent )
                {
                    string labelString;
                    if (Style.CustomLabelFormat == null)
                        labelString = labels[i].ToString(Style.LabelFormat);
                    else
                        labelString = labels[i].ToString(Style.CustomLabelFormat);

					Graphics2D.DrawCircleString( g, location, SpaceInfo.TruncatedSize,
                        labelString, 
                        font, 
                        Style.LabelStyle.LabelColor,
                        labelAngle, 
                        flippedText, 
                        StringAlignment.Far, 
                        StringAlignment.Center );

				}		
			}
		}			
		/// <summary>
		/// Mirror of the left side: the anchor is Bound.Left plus the tick reach, labels are
		/// left-aligned, and even-index labels move right by LabelWidth when staggered.
		/// </summary>
		protected virtual void DrawRightSideTickMarkLabel( Plot plot, Graphics g, AxisLabels labels, AxisSide side ) 
		{
			if( labels == null ) return;

			PointF location;
            Font font = Style.LabelStyle.LabelFont;
			float labelAngle    = Style.LabelStyle.LabelAngle;
			
			bool flippedText    = Style.LabelStyle.FlippedText;
			
            float tickMarkLength = (float)MaxTickMarkWidth();
            float axisLocation = Bound.Left;
			
			for( int i = 0; i < labels.Count; i++ ) 
			{              				
                location = (PointF) plot.World2Screen( labels[i].Location );

                DrawTickMark( g, location, Bound, side );		
                
                location.X = axisLocation + tickMarkLength;
                // Stagger those label if needed
                if( SpaceInfo.OverlappedType == AutoLabelTypes.Staggered ||
                    Style.LabelStyle.Staggered) 					
                {
					if( i % 2 == 0 ) 
						location.X = location.X + SpaceInfo.LabelWidth;
				}
                           
                // Draw axis labels
                if( Style.LabelStyle.Visible &&
                    labels[i].Enable && 
                    Style.LabelStyle.LabelColor != Color.Transparent )
                {
                    string labelString;
                    if (Style.CustomLabelFormat == null)
                        labelString = labels[i].ToString(Style.LabelFormat);
                    else
                        labelString = labels[i].ToString(Style.CustomLabelFormat);

					Graphics2D.DrawCircleString( g, location, SpaceInfo.TruncatedSize,
                        labelString, 
                        font, 
                        Style.LabelStyle.LabelColor,
                        labelAngle, 
                        flippedText, 
                        StringAlignment.Near, 
                        StringAlignment.Center );						
				}
			}
		}				
		
		/// <summary>
		/// The anchor is Bound.Top plus the tick reach. The stored overlap type picks each label's
		/// angle and offset: Rotate45 gives 45, both Rotate90 kinds give 90, and both Truncated
		/// kinds force 0. Staggered kinds push even-index labels down by LabelWidth.
		/// </summary>
		protected virtual void DrawBottomSideTickMarkLabel( Plot plot, Graphics g, AxisLabels labels, AxisSide side ) 
		{
			if( labels == null ) return;
			PointF location;
			Font  font			= Style.LabelStyle.LabelFont;
			float labelAngle    = Style.LabelStyle.LabelAngle;
			bool flippedText    = Style.LabelStyle.FlippedText;
			
            /*
             * If label over lapped, stagger label or overlapped label;
            */			            
			
            float tickMarkDepth = (float)MaxTickMarkWidth(); // offset
            float axisLocation = Bound.Top;

            StringAlignment vertAlign = StringAlignment.Near;
            StringAlignment horAlign = StringAlignment.Near;

            for (int i = 0; i < labels.Count; i++)
            {                
                location = (PointF)plot.World2Screen(labels[i].Location);
                DrawTickMark( g, location, Bound, side );
				
                location.Y = axisLocation + tickMarkDepth;
                // staggered
                if ((SpaceInfo.OverlappedType == AutoLabelTypes.Staggered ||
                    Style.LabelStyle.Staggered) && i % 2 == 0)
                {
                    location.Y = location.Y + SpaceInfo.LabelWidth;
                }
				else if( SpaceInfo.OverlappedType == AutoLabelTypes.Rotate45 )
				{
					labelAngle = 45;				
				}
				else if( SpaceInfo.OverlappedType == AutoLabelTypes.Rotate90 )
				{
					labelAngle = 90;
				} 
				else if( SpaceInfo.OverlappedType == AutoLabelTypes.StaggeredRotate90 )
				{
					labelAngle = 90;
					if( i % 2 == 0 )
						location.Y = location.Y + SpaceInfo.LabelWidth;
				}
                else if (SpaceInfo.OverlappedType == AutoLabelTypes.Truncated)
                {
                    labelAngle = 0;                    
                }
                else if (SpaceInfo.OverlappedType == AutoLabelTypes.TruncatedStaggered) 
                {
                    labelAngle = 0;                    
                    if (i % 2 == 0)
                        location.Y = location.Y + SpaceInfo.LabelWidth;
                }
                                

                // The alignments are declared outside the loop and only ever set to Center, so
                // once a label sets one, later labels keep it.
                if (labelAngle == 0 || labelAngle == 180)
                    horAlign = StringAlignment.Center;
                else
                    vertAlign = StringAlignment.Center;

                // Draw axis labels
                if (Style.LabelStyle.Visible &&
                    labels[i].Enable &&
                    Style.LabelStyle.LabelColor != Color.Transparent)
                {
                    string labelString;
                    if (Style.CustomLabelFormat == null)
                        labelString = labels[i].ToString(Style.LabelFormat);
                    else
                        labelString = labels[i].ToString(Style.CustomLabelFormat);
                    
					Graphics2D.DrawCircleString( g, location, SpaceInfo.TruncatedSize,
						labelString, 
						font, 
						Style.LabelStyle.LabelColor,
						labelAngle, 
						flippedText, 
						horAlign, 
						vertAlign );

				}
            }	
		}
		/// <summary>
		/// Mirror of the bottom side: the anchor is Bound.Bottom minus the tick reach, rotations
		/// use 315 and 270 degrees, and staggered offsets move even-index labels upward.
		/// </summary>
		protected virtual void DrawTopSideTickMarkLabel( Plot plot, Graphics g, AxisLabels labels, AxisSide side ) 
		{
            if (labels == null) return;

            PointF location;            
            Font font = Style.LabelStyle.LabelFont;
            float labelAngle = Style.LabelStyle.LabelAngle;
            bool flippedText = Style.LabelStyle.FlippedText;

            /*
             * If label over lapped, stagger label or overlapped label;
            */
                        
            float tickMarkDepth = (float)MaxTickMarkWidth(); // offset
            float axisLocation = Bound.Bottom;

            StringAlignment vertAlign = StringAlignment.Near;
            StringAlignment horAlign = StringAlignment.Near;

            for (int i = 0; i < labels.Count; i++)
            {               
                location = (PointF)plot.World2Screen(labels[i].Location);
                
				DrawTickMark( g, location, Bound, side );
                
                location.Y = axisLocation - tickMarkDepth;
                // staggered
                if ((SpaceInfo.OverlappedType == AutoLabelTypes.Staggered ||
                    Style.LabelStyle.Staggered) && i % 2 == 0)
                {
                    location.Y = location.Y - SpaceInfo.LabelWidth;
                }
                else if (SpaceInfo.OverlappedType == AutoLabelTypes.Rotate45)
                {
                    labelAngle = 315;
                }
                else if (SpaceInfo.OverlappedType == AutoLabelTypes.Rotate90)
                {
                    labelAngle = 270;
                }
				else if( SpaceInfo.OverlappedType == AutoLabelTypes.StaggeredRotate90 )
				{
                    labelAngle = 270;
					if( i % 2 == 0 ) 
						location.Y = location.Y - SpaceInfo.LabelWidth;
				}
                else if (SpaceInfo.OverlappedType == AutoLabelTypes.Truncated)
                {
                    labelAngle = 0;                    
                }
                else if (SpaceInfo.OverlappedType == AutoLabelTypes.TruncatedStaggered) 
                {
                    labelAngle = 0;                    
                    if (i % 2 == 0)
                        location.Y = location.Y - SpaceInfo.LabelWidth;
                }

                // At 0 or 180 degrees text is also aligned Far vertically, so it sits above the
                // anchor point instead of hanging below it.
                if (labelAngle == 0 || labelAngle == 180)
                {
                    horAlign = StringAlignment.Center;
                    vertAlign = StringAlignment.Far;
                }
                else
                    vertAlign = StringAlignment.Center;

                // Draw axis labels
                if (Style.LabelStyle.Visible &&
                    labels[i].Enable &&
                    Style.LabelStyle.LabelColor != Color.Transparent)
                {
                    string labelString;
                    if (Style.CustomLabelFormat == null)
                        labelString = labels[i].ToString(Style.LabelFormat);
                    else
                        labelString = labels[i].ToString(Style.CustomLabelFormat);

                    Graphics2D.DrawCircleString(g, location,SpaceInfo.TruncatedSize,
						labelString, 
						font, 
						Style.LabelStyle.LabelColor,
						labelAngle, 
						flippedText, 
						horAlign, 
						vertAlign );						  						
                }
            }
		}	
        
        /// <summary>
        /// Returns a strip as thick as the title text along the outer edge of Bound: left for Left,
        /// right for Right and HorizontalInside, top for Top, bottom for Bottom and VerticalInside.
        /// Example: Bound (0,0,60,300), a 14-pixel title and side Right give (46,0,14,300).
        /// </summary>
        private RectangleF GetTitleBound(Graphics g)
        {
            float titleHeight = g.MeasureString(Style.TitleStyle.Text, Style.TitleStyle.Font).Height;
            AxisSide axisSide = Side;

            switch (axisSide)
            {
                case AxisSide.Left:
                    return new RectangleF(Bound.Location,
                        new SizeF(titleHeight, Bound.Height));
                case AxisSide.Right:
                    return new RectangleF(Bound.Right - titleHeight, Bound.Y,
                         titleHeight, Bound.Height);
                case AxisSide.Top:
                    return new RectangleF(Bound.Location,
                        new SizeF(Bound.Width, titleHeight));
                case AxisSide.Bottom:
                    return new RectangleF(Bound.X, Bound.Bottom - titleHeight,
                        Bound.Width, titleHeight);
                case AxisSide.HorizontalInside:
                    return new RectangleF(Bound.Right - titleHeight, Bound.Y,
                         titleHeight, Bound.Height);
                case AxisSide.VerticalInside:
                    return new RectangleF(Bound.X, Bound.Bottom - titleHeight,
                        Bound.Width, titleHeight);
                // The empty rectangle here makes DrawAxisTitle skip drawing.
                default:
                    return Rectangle.Empty;
            }            
        }

		/// <summary>
		/// Fills the strip with the back color unless that color is transparent, then draws the
		/// text using the alignment converted from TextAlign. A left-side title is drawn turned
		/// half a turn, and right-side titles drop clipping.
		/// </summary>
		public void DrawAxisTitle( Graphics g ) 
		{
			if( Style.TitleStyle.Visible ) 
			{				
                RectangleF titleBound = GetTitleBound(g);                
                
                AxisSide axisSide = Side;
				if( !titleBound.IsEmpty )
				{
                    // String format align in vertical and horizontal by default
                    StringFormat  titleFormat = 
						LayoutUtils.ConvertEnumtoStrigFormat( Style.TitleStyle.TextAlign );
                    SolidBrush    titleBackBrush =
                        new SolidBrush( Style.TitleStyle.BackColor );
					SolidBrush    titleTextBrush =
                        new SolidBrush( Style.TitleStyle.ForeColor );

                    if (!Style.TitleStyle.BackColor.Equals(Color.Transparent))
                        g.FillRectangle(titleBackBrush, titleBound);

                    if (axisSide == AxisSide.Left)
                    {
                        SmoothingMode smoothingMode = g.SmoothingMode;
                        TextRenderingHint textRenderingHint = g.TextRenderingHint;

                        GraphicsContainer container = g.BeginContainer();
                        g.RotateTransform(180);
                        // With the rotation applied first, local point (x,y) maps to (Right−x,
                        // Bottom−y), so the local rectangle (0,0,Width,Height) covers titleBound
                        // with the text turned 180 degrees.
                        g.TranslateTransform(-titleBound.Right, -titleBound.Bottom);

                        // The caller's smoothing and text settings, saved above, are reapplied
                        // inside the container for the title text.
                        g.SmoothingMode = smoothingMode;
                        g.TextRenderingHint = textRenderingHint;

                        // Assigning NoClip replaces any flags the converted format carried, so
                        // text longer than the strip still shows.
                        titleFormat.FormatFlags = StringFormatFlags.NoClip;
                        g.DrawString(Style.TitleStyle.Text, Style.TitleStyle.Font, titleTextBrush,
                            new RectangleF(0, 0, titleBound.Width, titleBound.Height), titleFormat);

                        g.EndContainer(container);

                    }
                    else if (axisSide == AxisSide.Right ||
                             axisSide == AxisSide.HorizontalInside)
                    {
                        titleFormat.FormatFlags = StringFormatFlags.NoClip;
                        g.DrawString(Style.TitleStyle.Text, Style.TitleStyle.Font, titleTextBrush, titleBound, titleFormat);
                    }
                    else
                        g.DrawString(Style.TitleStyle.Text, Style.TitleStyle.Font, titleTextBrush, titleBound, titleFormat);

					// The brushes and format are created and disposed only when titleBound is not
					// empty.
					titleBackBrush.Dispose();
					titleTextBrush.Dispose();

					titleFormat.Dispose();
				}					
			}
		}

        /// <summary>
        /// Subscribes seven handlers to the current style. UnbindAxisStyle removes the same seven,
        /// so a handler added here must also be removed there. Removal with a new delegate works
        /// because delegates compare equal on target and method.
        /// </summary>
        protected virtual void BindAxisStyle() 
		{
			// Handle style event 
			Style.StyleChanged += new EventHandler( AxisStyleChanged );
			Style.ScaleChanged += new EventHandler( AxisStyleScaleChanged );
            Style.FitBorderChanged += new EventHandler(AxisStyleFitBorderChanged);
			Style.ScaleTypeChanged += new AxisScaleEventHandler(AxisStyleScaleTypeChanged);
			Style.AxisTypeChanged  += new EventHandler( AxisStyleAxisTypeChanged );
            Style.PositionChanged += new EventHandler(AxisPositionChanged);
            Style.VisibleChanged += new EventHandler(AxisVisibleChanged);
		}

		protected void UnbindAxisStyle( AxisStyle oldStyle )
		{
			oldStyle.StyleChanged -= new EventHandler( AxisStyleChanged );
			oldStyle.ScaleChanged -= new EventHandler( AxisStyleScaleChanged );
			oldStyle.FitBorderChanged -= new EventHandler( AxisStyleFitBorderChanged );
			oldStyle.ScaleTypeChanged -= new AxisScaleEventHandler( AxisStyleScaleTypeChanged );
			oldStyle.AxisTypeChanged -= new EventHandler( AxisStyleAxisTypeChanged );
			oldStyle.PositionChanged -= new EventHandler( AxisPositionChanged );
			oldStyle.VisibleChanged -= new EventHandler( AxisVisibleChanged );
		}

        /// <summary>
        /// A visibility change only needs a redraw, not a new scale.
        /// </summary>
        private void AxisVisibleChanged(object sender, EventArgs e)
        {
            OnInvalidated(e);
        }
		
        private void AxisPositionChanged(object sender, EventArgs e)
        {
            if (PositionChanged != null)
                PositionChanged(this, e);
        }
		/// <summary>
		/// OnStyleChanged already raises Invalidated, so subscribers see Invalidated twice for each
		/// style change.
		/// </summary>
		private void AxisStyleChanged( Object sender, EventArgs e ) 
		{
			OnStyleChanged( e ); // pass on
			OnInvalidated( e );  // need to invalidate
		}
        private void AxisStyleFitBorderChanged(Object sender, EventArgs e)
        {
            OnInvalidated(e);   // need to invalidate
        }
		/// <summary>
		/// Rewrites the field dataBound from Style.Min and Style.Max along the axis direction,
		/// keeping the cross dimension. It then reports the rectangle and invalidates. Example:
		/// horizontal axis, Min 0, Max 50 and dataBound (10,5)-(100,40) give (0,5)-(50,40).
		/// </summary>
		private void AxisStyleScaleChanged( Object sender, EventArgs e ) 
		{
            RectangleF rectangle = dataBound;
            if (Style.AxisType == AxisTypes.Horizontal)
                rectangle = RectangleF.FromLTRB((float)Style.Min, rectangle.Top, 
                    (float)Style.Max, rectangle.Bottom);
            else
                rectangle = RectangleF.FromLTRB(rectangle.Left, (float)Style.Min,
                    rectangle.Right, (float)Style.Max);
            dataBound = rectangle;

            OnDataBoundChanged(new DataBoundEventArgs(rectangle, Style.AxisType, Style.ScaleType));
			OnInvalidated( e );			
		}
		
		/// <summary>
		/// For a scale type other than None, prepares a scale from the current data range and fills
		/// in any of Max, Min and StepScale that are zero. It then runs the scale handler directly
		/// to move dataBound and raise the event. For None, it reports the unchanged range along
		/// with the label type and a true flag. Invalidated is raised at the end in both cases.
		/// </summary>
		private void AxisStyleScaleTypeChanged( Object sender, AxisScaleEventArgs e ) 
		{
			if( e.ScaleType != AxisScaleTypes.None ) 
			{
				ScaleInfo scaleInfo = null;
				if( Style.AxisType == AxisTypes.Horizontal )
					scaleInfo = ScaleManager.PrepareScale(					
						this.labelType, e.ScaleType, Style.Logbase, dataBound.Right, dataBound.Left, Style.FitBorder );
				else
					scaleInfo = ScaleManager.PrepareScale(
						this.labelType, e.ScaleType, Style.Logbase, dataBound.Bottom, dataBound.Top, Style.FitBorder );
				
				// The three assignments run between SuspendLayout and ResumeLayout(false).
				Style.SuspendLayout();
				// A zero value counts as unset, so a Max or Min deliberately set to 0 is also
				// replaced by the prepared scale's Stop or Start.
				if( Style.Max == 0 )
					Style.Max = (decimal)scaleInfo.Stop;
				if( Style.Min == 0 ) 
					Style.Min = (decimal) scaleInfo.Start;
				if( Style.StepScale == 0 ) 
					Style.StepScale = scaleInfo.Scale;
				Style.ResumeLayout( false );

                //Fire DataBoundChanged event                
                AxisStyleScaleChanged(null, EventArgs.Empty);
                
			}
            else
                OnDataBoundChanged(new DataBoundEventArgs(dataBound, 
                    Style.AxisType, e.ScaleType, LabelType, true));
			
			OnInvalidated( EventArgs.Empty );
		}
		
		private void AxisStyleAxisTypeChanged( Object sender, EventArgs e ) 
		{
			OnInvalidated( e );
		}

		protected void OnStyleChanged( EventArgs e ) 
		{
			if( StyleChanged != null ) 
				StyleChanged( this, e );
			OnInvalidated( e );
		}
		/// <summary>
		/// The passed argument is ignored; subscribers always receive EventArgs.Empty.
		/// </summary>
		protected void OnInvalidated( EventArgs e ) 
		{
			if( Invalidated != null ) 
				Invalidated( this, EventArgs.Empty );
		}
        /// <summary>
        /// The argument is passed through unchanged, so the sender and rectangle reach subscribers
        /// exactly as built by the caller.
        /// </summary>
        protected void OnDataBoundChanged(DataBoundEventArgs e)
        {
            if (AxisDataBoundChanged != null)
                AxisDataBoundChanged(this, e);
        }
		#endregion
	}

}
