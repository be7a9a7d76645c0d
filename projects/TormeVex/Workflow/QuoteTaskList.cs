using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The tasks of a quote's workflow.</summary>
    public partial class QuoteTaskList : List<QuoteTask>
    {
        public void Sort(QuoteTaskSortOptions option)
        {
            switch (option)
            {
                case QuoteTaskSortOptions.Deadline: Sort((x, y) => x.DeadlineDate.CompareTo(y.DeadlineDate)); break;
                case QuoteTaskSortOptions.Priority: Sort((x, y) => x.Priority.CompareTo(y.Priority)); break;
                case QuoteTaskSortOptions.StartDay: Sort((x, y) => x.StartDay.CompareTo(y.StartDay)); break;
                default: Sort((x, y) => string.CompareOrdinal(x.QuoteNumber, y.QuoteNumber)); break;
            }
        }

        /// <summary>The page of the list from index on, at most count items (fewer at the end).</summary>
        public new QuoteTaskList GetRange(int index, int count)
        {
            QuoteTaskList page = new QuoteTaskList();
            page.AddRange(base.GetRange(Math.Min(index, Count), Math.Max(0, Math.Min(count, Count - index))));
            return page;
        }

        /// <summary>The first task with this TaskID, or null. An int index is a TaskID, not a position.</summary>
        public new QuoteTask this[int taskID]
        {
            get { return Find(task => task.TaskID == taskID); }
        }

        /// <summary>
        /// Tasks with DNP, IP or NA status keep their deadline. Otherwise the deadline is the day
        /// before the earliest start of its child tasks (ChildTasks, by TaskID), or numDays - 1
        /// when there are none, and never earlier than EndDay.
        /// </summary>
        public void CalculateDeadline(QuoteTask oTask, int numDays)
        {
            switch (oTask.Status)
            {
                case QuoteTaskStatuses.DNP:
                case QuoteTaskStatuses.IP:
                case QuoteTaskStatuses.NA:
                    return;
            }

            int thisDay = numDays;
            foreach (int childID in oTask.ChildTasks)
            {
                QuoteTask childTask = this[childID];
                if (childTask != null && childTask.StartDay < thisDay)
                    thisDay = childTask.StartDay;
            }
            oTask.DeadlineDay = thisDay - 1;
            if (oTask.DeadlineDay < oTask.EndDay)
                oTask.DeadlineDay = oTask.EndDay;
        }
    }
}
