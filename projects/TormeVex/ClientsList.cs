/*
 * A plain List of Clients records, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientsList : List<Clients>
    {
    }
}
