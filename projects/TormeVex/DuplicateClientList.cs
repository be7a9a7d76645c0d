/*
 * A list of DuplicateClient items that adds nothing beyond List<DuplicateClient>.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class DuplicateClientList : List<DuplicateClient>
    {
    }
}
