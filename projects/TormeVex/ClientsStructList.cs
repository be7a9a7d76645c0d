/*
 * A plain List of ClientsStruct contacts, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientsStructList : List<ClientsStruct> { }
}
