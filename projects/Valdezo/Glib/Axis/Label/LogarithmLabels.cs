/*
 * Holds logarithmic tick labels and picks the longer text of the first and last item as the widest
 * label, in each item's default form or through a LabelFormat.
 */
namespace Valdezo.Glib.Axis.Label
{
    public class LogarithmLabels : AxisLabels
    {
        public LogarithmLabels() { }

        public override string GetMaxString()
        {
            // Only the two end items are compared; on equal length the last one wins, and a single
            // item is returned as it is.
            if (Count >= 2)
            {
                if (this[0].ToString().Length > this[Count - 1].ToString().Length)
                    return this[0].ToString();
                else
                    return this[Count - 1].ToString();
            }
            else return this[0].ToString();
        }

        /// <summary>
        /// Gets the maximum string.
        /// </summary>
        /// <param name="labelFormat">The label format.</param>
        /// <returns></returns>
        public override string GetMaxString(LabelFormat labelFormat)
        {
            if (Count >= 2)
            {
                if (this[0].ToString(labelFormat).Length > this[Count - 1].ToString(labelFormat).Length)
                    return this[0].ToString(labelFormat);
                else
                    return this[Count - 1].ToString(labelFormat);
            }
            else
                return this[0].ToString(labelFormat);
        }
    }
}
