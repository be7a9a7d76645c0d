/*
 * A list of grouping change logs with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientGroupingChangeLogList : List<ClientGroupingChangeLog>
    {
    }
}
