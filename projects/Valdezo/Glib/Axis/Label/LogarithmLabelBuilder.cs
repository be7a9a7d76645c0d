using System;
using System.Drawing;
using System.Drawing.Drawing2D;


namespace Valdezo.Glib.Axis.Label
{
    /// <summary>
    /// Builds ticks for each power of the base and its multiples; only the first of each decade and
    /// the very last tick show labels.
    /// </summary>
    public class LogarithmLabelBuilder : AxisLabelBuilder
    {
        private AxisLabels axisLabel = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="LogarithmLabelBuilder"/> class.
        /// </summary>
        /// <param name="scaleInfo">The scale info.</param>
        /// <param name="style">The style.</param>
        /// <param name="dataBound">The data bound.</param>
        public LogarithmLabelBuilder(ScaleInfo scaleInfo, AxisStyle style, RectangleF dataBound) : base(scaleInfo, style, dataBound)
        {
            // A base of 1 also passes this check, and Math.Log with base 1 yields NaN.
            if (style.Logbase <= 0) throw new ArgumentException(" Can't Calculate Scale (Logbase negative)");
            if (scaleInfo.Start < scaleInfo.Stop)
            {
                axisLabel = new LogarithmLabels();
                double start = scaleInfo.Start;
                double stop = scaleInfo.Stop;
                double pow;
                float tm;

                bool IsHorizontal = style.AxisType == AxisTypes.Horizontal;
                int base_ = style.Logbase;
                PointF pt;

                int m, innerBase, j;
                // The loop covers whole powers from m up to, but not including, innerBase.
                m = ScaleManager.Log2Power(base_, start, false);
                innerBase = ScaleManager.Log2Power(base_, stop, true);

                pt = new PointF(dataBound.Left, dataBound.Top);
                for (int i = m; i < innerBase; i++)
                {
                    for (j = 0; j < base_; j++)
                    {
                        // Equals base^i times (j + 1); e.g. base 10, i = 2, j = 3 gives 400,
                        // placed at log10(400) ≈ 2.60.
                        pow = Math.Pow(base_, i) + Math.Pow(base_, i) * j;
                        tm = (float)Math.Log(pow, base_);
                        if (IsHorizontal) pt.X = tm; else pt.Y = tm;
                        // Only each power itself and the last tick of the final decade are
                        // enabled.
                        if (j == 0 || (i == innerBase - 1 && j == base_ - 1))
                            axisLabel.Add(new LogItem(pt, pow, true));
                        else
                            axisLabel.Add(new LogItem(pt, pow, false));
                    }
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LogarithmLabelBuilder"/> class.
        /// </summary>
        /// <param name="scaleInfo">The scale info.</param>
        /// <param name="style">The style.</param>
        /// <param name="dataBound">The data bound.</param>
        /// <param name="xScale">The x scale.</param>
        public LogarithmLabelBuilder(ScaleInfo scaleInfo, AxisStyle style, RectangleF dataBound, double xScale) : base(scaleInfo, style, dataBound)
        {
            if (style.Logbase <= 0) throw new ArgumentException(" Can't Calculate Scale (Logbase negative)");
            if (scaleInfo.Start < scaleInfo.Stop)
            {
                axisLabel = new LogarithmLabels();
                double start = scaleInfo.Start;
                double stop = scaleInfo.Stop;
                double pow;
                double scale = xScale;
                float tm;

                bool IsHorizontal = style.AxisType == AxisTypes.Horizontal;
                int base_ = style.Logbase;
                PointF pt;

                int m, innerBase, j;
                m = ScaleManager.Log2Power(base_, start, false);
                innerBase = ScaleManager.Log2Power(base_, stop, true);
                if (IsHorizontal)
                    pt = new PointF(0, dataBound.Top); else pt = new PointF(dataBound.Left, 0);

                if (IsHorizontal)
                {
                    // Scale becomes powers per drawing unit; e.g. 3 decades over 300 pixels gives
                    // 0.01, so log position 2.60 with m = 2 lands at 60.
                    if (dataBound.Width != 0) scale = (innerBase - m) / dataBound.Width;
                }
                else
                {
                    if (dataBound.Height != 0) scale = (innerBase - m) / dataBound.Height;
                }
                // A zero scale falls back to 1 so tick positions stay finite.
                if (scale == 0)
                    scale = 1;
                for (int i = m; i < innerBase; i++)
                {
                    for (j = 0; j < base_; j++)
                    {
                        pow = Math.Pow(base_, i) + Math.Pow(base_, i) * j;
                        tm = (float)Math.Log(pow, base_);
                        if (IsHorizontal) pt.X = (float)((tm - m) / scale); else pt.Y = (float)((tm - m) / scale);
                        if (j == 0 || (i == innerBase - 1 && j == base_ - 1))
                            axisLabel.Add(new LogItem(pt, pow, true));
                        else
                            axisLabel.Add(new LogItem(pt, pow, false));
                    }
                }
            }
        }

        /// <summary>
        /// Makes the log data range.
        /// </summary>
        /// <param name="min">The min.</param>
        /// <param name="max">The max.</param>
        /// <param name="logbase">The logbase.</param>
        /// <returns></returns>
        /// <remarks>Make user input value match with new scale or parents's scale</remarks>
        public static PointF MakeLogDataRange(double min, double max, double logbase)
        {
            // Non-positive minimums have no logarithm, so base^-2 is used instead.
            if (min <= 0) min = (float)Math.Pow(logbase, -2);
            if (logbase <= 0) throw new Exception(" Can't Calculate Scale (Logbase negative)");
            min = (float)Math.Log(min, logbase);
            max = (float)Math.Log(max, logbase);
            // The range is widened to whole powers: max rounds up, min rounds down; e.g.
            // log values -1.5 and 2.3 give -2 and 3.
            max = (float)Math.Ceiling(max);
            min = Math.Floor(min);
            return new PointF((float)min, (float)max);
        }

        /// <summary>
        /// Returns an <see cref="AxisLabels"/> instance
        /// </summary>
        /// <returns>returns an already built axis label <see cref="AxisLabels"/></returns>
        public override AxisLabels GetInstance()
        { return axisLabel; }
    }
}
