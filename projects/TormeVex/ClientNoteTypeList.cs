/*
 * A plain List of ClientNoteType entries, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientNoteTypeList : List<ClientNoteType>
    {
    }
}
