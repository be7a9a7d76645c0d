/*
 * A plain List of WarrantyLength, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class WarrantyLengthList : List<WarrantyLength>
    {
    }
}
