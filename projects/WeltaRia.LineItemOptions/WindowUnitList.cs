/*
 * A named List of WindowUnit entries, with no members of its own.
 */
using System.Collections.Generic;

namespace WeltaRia.LineItemOptions
{
    public class WindowUnitList : List<WindowUnit>
    {
    }
}
