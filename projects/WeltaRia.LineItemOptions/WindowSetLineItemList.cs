/*
 * A named List of WindowSetLineItem entries, with no members of its own.
 */
using System.Collections.Generic;

namespace WeltaRia.LineItemOptions
{
    public class WindowSetLineItemList : List<WindowSetLineItem>
    {
    }
}
