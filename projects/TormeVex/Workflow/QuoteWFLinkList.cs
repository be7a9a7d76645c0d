using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The links of a quote's workflow.</summary>
    public class QuoteWFLinkList : List<QuoteWFLink>
    {
        public QuoteWFLink GetLink(int parentTaskID, int childTaskID)
        {
            return Find(l => l.ParentTask != null && l.ChildTask != null && l.ParentTask.TaskID == parentTaskID && l.ChildTask.TaskID == childTaskID);
        }

    }
}
