/*
 * A named List of WindowLineItem entries, with no members of its own.
 */
using System.Collections.Generic;

namespace WeltaRia.LineItemOptions
{
    public class WindowLineItemList : List<WindowLineItem>
    {
    }
}
