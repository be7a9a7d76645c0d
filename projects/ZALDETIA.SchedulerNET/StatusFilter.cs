/*
 * Pairs display text with a list of ScheduledStatus values. Both constructors start Status as an
 * empty list, and ToString returns the text so that list controls show it.
 */
using System.Collections.Generic;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class StatusFilter
    {
        public StatusFilter()
        {
            DisplayText = "";
            Status = new List<ScheduledStatus>();
        }
        public StatusFilter(string Text)
        {
            DisplayText = Text;
            Status = new List<ScheduledStatus>();
        }
        public string DisplayText;
        public List<ScheduledStatus> Status;

        public override string ToString()
        {
            return DisplayText;
        }
    }
}
