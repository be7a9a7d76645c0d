using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The links of a quote's workflow.</summary>
    public class QuoteWFLinkList : List<QuoteWFLink>
    {
        /// <summary>The link between the tasks with these row IDs (Instance), as QuoteWFTaskLinks stores them; null when none.</summary>
        public QuoteWFLink GetLink(int parentTaskID, int childTaskID)
        {
            return Find(l => l.ParentTask != null && l.ChildTask != null && l.ParentTask.Instance == parentTaskID && l.ChildTask.Instance == childTaskID);
        }

    }
}
