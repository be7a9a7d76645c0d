/*
 * A list of special-order display rows, with no members beyond those of List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class SpecialOrderDisplayList : List<SpecialOrderDisplay>
    {
    }
}
