/*
 * Holds numeric axis labels and returns the longest label text, found either from each item's own
 * text or through a label format.
 */
namespace Valdezo.Glib.Axis.Label
{
    public class ValueLabels : AxisLabels
    {
        public ValueLabels()
        {
        }

		public override string GetMaxString()
		{
			// The cast needs every item to be a NumberItem; on a tie the first is kept, and an
			// empty list gives an empty string.
			string max=string.Empty;
			for (int i = 0; i < Count; i++)
				if (((NumberItem)this[i]).ToString().Length > max.Length)
					max = ((NumberItem)this[i]).ToString();
			return max;
		}

        public override string GetMaxString(Valdezo.Glib.Axis.Label.LabelFormat labelFormat)
        {
            string max = string.Empty;
            for (int i = 0; i < Count; i++)
                if (this[i].ToString(labelFormat).Length > max.Length)
                    max = this[i].ToString(labelFormat);
            return max;
        }
    }
}
