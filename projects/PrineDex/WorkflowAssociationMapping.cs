/*
 * Pairs an integer workflow ID with an integer workflow type, both starting at 0.
 */
using CommonLibrary;

namespace PrineDex
{
    public class WorkflowAssociationMapping
    {
        public int WorkflowID { get; set; }
        public int WorkflowType { get; set; }
    }
}
