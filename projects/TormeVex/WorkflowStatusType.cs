/*
 * Two status kinds, project and quote, numbered 0 and 1 by default.
 */
namespace TormeVex
{
    public enum WorkflowStatusType
    {
        ProjectStatus,
        QuoteStatus,
    }
}
