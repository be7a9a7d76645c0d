/*
 * A plain List of ClientsStructSearchResult rows, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientsStructSearchResultList : List<ClientsStructSearchResult>
    {
    }
}
