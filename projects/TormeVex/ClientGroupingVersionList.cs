/*
 * A list of grouping versions with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientGroupingVersionList : List<ClientGroupingVersion>
    {
    }
}
