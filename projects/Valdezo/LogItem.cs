using System.Drawing;
using Valdezo.Glib.Axis.Label;


namespace Valdezo
{
    public class LogItem : TickMarkItem
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LogItem"/> class.
        /// </summary>
        /// <param name="location">The location.</param>
        /// <param name="value">The value.</param>
        /// <param name="enable">if set to <c>true</c> [enable].</param>
        public LogItem(PointF location, object value, bool enable) : 
            base(location, value)
        { Enable = enable; }

        /// <summary>
        /// Converts this label to its string representation.
        /// </summary>
        /// <param name="format">The format.</param>
        /// <returns>The string representation.</returns>
        protected override string ToString(AxisLabelFormat format)
        { return ((double)Value).ToString("F5"); }

        /// <summary>
        /// Converts this label to its string representation in given label's format.
        /// </summary>
        /// <param name="format">The format.</param>
        /// <returns>The string representation in given label's format.</returns>
        public override string ToString(LabelFormat labelFormat)
        {
            // Throws InvalidCastException if the value is not a boxed double.
            return labelFormat.DoubleConvert((double)Value);
        }
    }
}
