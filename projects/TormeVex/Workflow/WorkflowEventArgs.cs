using System;

namespace TormeVex
{
    /// <summary>A workflow task event of a quote: the task, its workflow, and what handling it did.</summary>
    public class WorkflowEventArgs : EventArgs
    {
        public QuoteWFInfo QuoteInfo { get; set; }
        public QuoteTask QuoteTask { get; set; }
        /// <summary>True when raised from an open quote, which saves its workflow itself.</summary>
        public bool FromQuote { get; set; }
        public bool TaskCompleted { get; set; }
        public bool EngineeringCompleted { get; set; }
    }
}
