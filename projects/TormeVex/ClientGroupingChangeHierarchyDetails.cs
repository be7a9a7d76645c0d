/*
 * One hierarchy, by ID and name, as a grouping change records it.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientGroupingChangeHierarchyDetails
    {
        public Guid HierarchyID { get; set; }
        public string HierarchyName { get; set; }


    }
}
