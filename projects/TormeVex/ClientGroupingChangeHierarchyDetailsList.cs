/*
 * A list of hierarchy details with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientGroupingChangeHierarchyDetailsList : List<ClientGroupingChangeHierarchyDetails>
    {
    }
}
