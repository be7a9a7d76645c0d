/*
 * Holds string axis labels in the order they were added and finds the longest label text, with or
 * without a label format.
 */
namespace Valdezo.Glib.Axis.Label
{
    public class StringLabels : AxisLabels
    {
        public StringLabels()
        {
        }

		/// <summary>
		/// Left empty, so string labels keep the order they were added in.
		/// </summary>
		public override void SortbyValue()
		{
			return;
		}

		public override string GetMaxString()
		{
			// On a tie the first longest text is kept, and an empty list returns an empty string.
			string max=string.Empty;
			for (int i = 0; i < Count; i++)
				if (((StringItem)this[i]).ToString().Length > max.Length)
					max = ((StringItem)this[i]).ToString();
			return max;
		}

        public override string GetMaxString(Valdezo.Glib.Axis.Label.LabelFormat labelFormat)
        {
            string max = string.Empty;
            for (int i = 0; i < Count; i++)
                if (((StringItem)this[i]).ToString(labelFormat).Length > max.Length)
                    max = ((StringItem)this[i]).ToString(labelFormat);
            return max;
        }
    }
}
