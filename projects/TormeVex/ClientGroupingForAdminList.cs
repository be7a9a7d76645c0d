/*
 * A list of admin grouping records with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientGroupingForAdminList : List<ClientGroupingForAdmin>
    {
    }
}
