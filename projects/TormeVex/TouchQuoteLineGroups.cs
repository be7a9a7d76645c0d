/*
 * A List of Quotation.TouchQuoteLineGroup, adding no members of its own.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class TouchQuoteLineGroups : List<Quotation.TouchQuoteLineGroup>
    {


    }
}
