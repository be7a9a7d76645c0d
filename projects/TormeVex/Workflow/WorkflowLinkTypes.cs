namespace TormeVex
{
    /// <summary>When the child task of a workflow link follows its parent.</summary>
    public enum WorkflowLinkTypes
    {
        /// <summary>Once the parent is completed or dismissed.</summary>
        Always,
        /// <summary>Only when the parent is completed.</summary>
        OnComplete,
        /// <summary>Only when the parent is dismissed.</summary>
        OnDismissed
    }
}
