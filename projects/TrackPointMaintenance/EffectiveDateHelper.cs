/*
 * Pairs an item master ID with an effective date and turns the pair into one text key.
 */
using System;

namespace TrackPointMaintenance
{
    public class EffectiveDateHelper
    {
        public EffectiveDateHelper(int IMID, DateTime EffDate)
        {
            this.ItemMasterID = IMID;
            this.EffectiveDate = EffDate;
        }

        public int ItemMasterID { get; set; }
        public DateTime EffectiveDate { get; set; }

        public override string ToString()
        {
            // The time of day is dropped. For ID 42, any time on a given day gives "IM42D"
            // followed by that day's short date string in the current culture.
            return "IM" + this.ItemMasterID.ToString() + "D" + this.EffectiveDate.Date.ToShortDateString();
        }
    }
}
