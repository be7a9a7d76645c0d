/*
 * A plain list of client results with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PKTestSessionClientResultList : List<PKTestSessionClientResult>
    {
    }
}
