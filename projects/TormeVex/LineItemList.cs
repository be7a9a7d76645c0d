/*
 * A List of Quotation.clsLineItem under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class LineItemList : List<TormeVex.Quotation.clsLineItem>
    {
    }
}
