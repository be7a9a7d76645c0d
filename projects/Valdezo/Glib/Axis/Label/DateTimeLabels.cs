/*
 * Collects date-time tick labels and finds the longest label text, either in each item's default
 * form or through a given LabelFormat.
 */
namespace Valdezo.Glib.Axis.Label
{
    public class DateTimeLabels : AxisLabels
    {
        public DateTimeLabels() { }

        public override void SortbyValue()
        {

        }

        public override string GetMaxString()
        {
            // Each item is cast to DateTimeItem, whose plain ToString uses the "g" pattern; on
            // equal length the earlier label is kept, and an empty list gives an empty string.
            string maxText = string.Empty;
            for (int i = 0; i < this.Count; i++)
                if (((DateTimeItem)this[i]).ToString().Length > maxText.Length)
                    maxText = ((DateTimeItem)this[i]).ToString();
            return maxText;
        }

        public override string GetMaxString(LabelFormat labelFormat)
        {
            string maxText = string.Empty;
            for (int i = 0; i < this.Count; i++)
                if (this[i].ToString(labelFormat).Length > maxText.Length)
                    maxText = this[i].ToString(labelFormat);
            return maxText;
        }
    }
}
