/*
 * Holds a workflow field name, a filter field and second and third sort orders as strings;
 * WorkflowFieldList adds no members to List.
 */
using System.Collections.Generic;
using CommonLibrary;

namespace PrineDex
{
    public class WorkflowField
    {
        public string WorkflowFieldName { get; set; }
        public string WorkflowFilterField { get; set; }
        public string SecondSortOrder { get; set; }
        public string ThirdSortOrder { get; set; }
    }

    public class WorkflowFieldList : List<WorkflowField>
    {

    }
}
