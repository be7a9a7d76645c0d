using System;
using System.Drawing;


namespace Valdezo.Glib.Axis.Label
{
    /// <summary>
    /// Builds one date tick per scale step from start through stop, advancing the date by the
    /// chosen increase unit.
    /// </summary>
    public class DateTimeLabelBuilder : AxisLabelBuilder
    {
        private TimeSpan timeSpan;
        private DefaultDateTimeIncrease increaseType;
        private AxisLabels axisLabel = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="DateTimeLabelBuilder"/> class.
        /// </summary>
        /// <param name="scaleInfo">The scale info.</param>
        /// <param name="style">The style.</param>
        /// <param name="dataBound">The data bound.</param>
        public DateTimeLabelBuilder(ScaleInfo scaleInfo, AxisStyle style, RectangleF dataBound) :
            this(scaleInfo, style, dataBound, 1.0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateTimeLabelBuilder"/> class.
        /// </summary>
        /// <param name="scaleInfo">The scale info.</param>
        /// <param name="style">The style.</param>
        /// <param name="dataBound">The data bound.</param>
        /// <param name="xUnitScale">The x unit scale.</param>
        public DateTimeLabelBuilder(ScaleInfo scaleInfo, AxisStyle style, 
            RectangleF dataBound, double xUnitScale) : 
            this(scaleInfo, style, dataBound, xUnitScale, DefaultDateTimeIncrease.Days, TimeSpan.Zero)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateTimeLabelBuilder"/> class.
        /// </summary>
        /// <param name="scaleInfo">The scale info.</param>
        /// <param name="style">The style.</param>
        /// <param name="dataBound">The data bound.</param>
        /// <param name="xUnitScale">The x unit scale.</param>
        /// <param name="dateTimeIncrease">The date time increase.</param>
        /// <param name="timeSpan">The time span.</param>
        public DateTimeLabelBuilder(ScaleInfo scaleInfo, AxisStyle style, 
            RectangleF dataBound, double xUnitScale, DefaultDateTimeIncrease dateTimeIncrease, TimeSpan timeSpan) : 
            base(scaleInfo, style, dataBound)
        {
            IncreaseType = dateTimeIncrease;
            DateTimeScale = timeSpan;

            // A zero unit scale would make every tick position infinite, so it is replaced with 1.
            if (xUnitScale == 0) xUnitScale = 1;

            // An empty or reversed range produces no labels and GetInstance returns null.
            if (scaleInfo.Start < scaleInfo.Stop)
            {
                axisLabel = new DateTimeLabels();

                double start = scaleInfo.Start;
                double stop = scaleInfo.Stop;

                double dMax;

                DateTime dt;
                PointF pt = new PointF(dataBound.Left, dataBound.Top);

                // Now just create ticks
                dMax = stop;
                double scale = scaleInfo.Scale;

                double val = start;
                if (scaleInfo.AutoIncrease)
                {
                    // Only an auto-increasing scale with a DateTime initial value starts from that
                    // date; otherwise ticks begin at the current time.
                    if (scaleInfo.InitValue != null && scaleInfo.InitValue.GetType() == typeof(DateTime))
                        dt = (DateTime)scaleInfo.InitValue;
                    else
                        dt = DateTime.Now;
                }
                else
                {
                    dt = DateTime.Now;
                }

                // The stop value is inclusive; e.g. start 0, stop 3 and scale 1 produce four
                // ticks.
                while (val <= dMax)
                {
                    axisLabel.Add(new DateTimeItem(pt, dt));

                    switch (IncreaseType)
                    {
                        case DefaultDateTimeIncrease.Years:
                            // Years and months take whole steps only, so a fractional scale such
                            // as 1.5 is truncated to 1.
                            dt = dt.AddYears((int)scale);
                            break;
                        case DefaultDateTimeIncrease.Months:
                            dt = dt.AddMonths((int)scale);
                            break;
                        case DefaultDateTimeIncrease.Weeks:
                            dt = dt.AddDays(scale * 7);
                            break;
                        case DefaultDateTimeIncrease.Days:
                            dt = dt.AddDays(scale);
                            break;
                        case DefaultDateTimeIncrease.Hours:
                            dt = dt.AddHours(scale);
                            break;
                        case DefaultDateTimeIncrease.Seconds:
                            dt = dt.AddSeconds(scale);
                            break;
                        case DefaultDateTimeIncrease.Minutes:
                            dt = dt.AddMinutes(scale);
                            break;
                        case DefaultDateTimeIncrease.Milliseconds:
                            dt = dt.AddMilliseconds(scale);
                            break;
                        case DefaultDateTimeIncrease.Ticks:
                            dt = dt.AddTicks((long)scale);
                            break;
                        default:
                            // For other increase types a nonzero DateTimeScale is used as the
                            // step; otherwise one day.
                            if (!DateTimeScale.Equals(TimeSpan.Zero)) dt = dt.Add(DateTimeScale);
                            else dt = dt.Add(new TimeSpan(1, 0, 0, 0));
                            break;
                    }
                    // The numeric value and the drawing position both advance by the scale
                    // whatever date unit is used.
                    val += scale;
                    // xUnitScale has already been forced to nonzero, so the divided branch is the
                    // one taken.
                    if (xUnitScale == 0)
                        if (style.AxisType == AxisTypes.Horizontal) pt.X += (float)scale;
                        else pt.Y += (float)scale;
                    else
                        if (style.AxisType == AxisTypes.Horizontal) pt.X += (float)(scale / xUnitScale);
                        else pt.Y += (float)(scale / xUnitScale);
                }
            }
        }

        /// <summary>
        /// Gets or sets the type of the increase.
        /// </summary>
        /// <value>The type of the increase.</value>
        public DefaultDateTimeIncrease IncreaseType
        {
            get { return increaseType; }
            set { increaseType = value; }
        }

        /// <summary>
        /// Gets or sets the date time scale.
        /// </summary>
        /// <value>The date time scale.</value>
        public TimeSpan DateTimeScale
        {
            get { return timeSpan; }
            set { timeSpan = value; }
        }

        /// <summary>
        /// Returns an <see cref="AxisLabels"/> instance
        /// </summary>
        /// <returns>returns already built Axis Labels <see cref="AxisLabels"/></returns>
        public override AxisLabels GetInstance()
        { return axisLabel; }
    }
}
