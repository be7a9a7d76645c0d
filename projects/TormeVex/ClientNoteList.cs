/*
 * A plain List of ClientNote entries, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientNoteList : List<ClientNote>
    {
    }
}
