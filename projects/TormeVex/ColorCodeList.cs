/*
 * A plain List of ColorCode entries, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ColorCodeList : List<ColorCode>
    {
    }
}
