/*
 * A plain list of PK test groups with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PKTestGroupList : List<PKTestGroup>
    {
    }
}
