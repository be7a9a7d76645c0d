using System;
using System.Text;
using System.Drawing;
using Valdezo.Glib.Axis.Label;


namespace Valdezo
{
    /// <summary>
    /// Base for a single tick on an axis: a drawing location, the underlying value and whether its
    /// label is shown.
    /// </summary>
    public abstract class TickMarkItem
    {
        private PointF location;
        private object value;
        private bool enable;

        protected abstract string ToString(AxisLabelFormat format);
        public abstract string ToString(LabelFormat labelFormat);

        /// <summary>
        /// Initializes a new instance of the <see cref="TickMarkItem"/> class.
        /// </summary>
        /// <param name="location">The location.</param>
        /// <param name="value">The value.</param>
        public TickMarkItem(PointF location, object value)
        {
        	this.location = location;
            this.value = value;
            this.enable = true;
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="TickMarkItem"/> is enable.
        /// </summary>
        /// <value><c>true</c> if enable; otherwise, <c>false</c>.</value>
        public bool Enable
        {
            get { return enable; }
            set { enable = value; }
        }

        /// <summary>
        /// Gets the location.
        /// </summary>
        /// <value>The location.</value>
        public PointF Location
        {
            get { return location; }
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <value>The value.</value>
        public object Value
        {
            get { return value; }
        }

        /// <summary>
        /// Returns a <see cref="T:System.String"/> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.String"/> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // Uses the subclass's fixed default formatting rather than a LabelFormat.
            return ToString(AxisLabelFormat.None);
        }

        /// <summary>
        /// Returns a <see cref="T:System.String"/> that represents this instance.
        /// </summary>
        /// <param name="iLabelFormat">The i label format.</param>
        /// <returns>A <see cref="T:System.String"/> that represents this instance.</returns>
        public virtual string ToString(ILabelFormat iLabelFormat)
        {
            // The value is passed as an object, so the format's conversion parses its text form.
            return iLabelFormat.Convert(this.value);
        }
    }

    /// <summary>
    /// Represents a date time item
    /// </summary>
    public class DateTimeItem : TickMarkItem
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DateTimeItem"/> class.
        /// </summary>
        /// <param name="location">The location</param>
        /// <param name="value">The value</param>
        public DateTimeItem(PointF location, object value)
            : base(location, value)
        { }

        /// <summary>
        /// Converts this label to its string representation.
        /// </summary>
        /// <param name="format">The format.</param>
        /// <returns>The string representation.</returns>
        protected override string ToString(AxisLabelFormat format)
        { return ((DateTime)Value).ToString("g"); }

        /// <summary>
        /// Converts this label to its string representation in given label's format.
        /// </summary>
        /// <param name="format">The format.</param>
        /// <returns>The string representation in given label's format.</returns>
        public override string ToString(LabelFormat labelFormat)
        {
            // Throws InvalidCastException if the stored value is not a DateTime.
            return labelFormat.DateTimeConvert((DateTime)Value);
        }
    }
}
