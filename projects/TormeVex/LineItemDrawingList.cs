/*
 * A List of Quotation.LineItemDrawing under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class LineItemDrawingList : List<Quotation.LineItemDrawing>
    {
    }
}
