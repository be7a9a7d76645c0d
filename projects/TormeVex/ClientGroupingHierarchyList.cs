/*
 * A list of grouping hierarchies with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientGroupingHierarchyList : List<ClientGroupingHierarchy>
    {
    }
}
