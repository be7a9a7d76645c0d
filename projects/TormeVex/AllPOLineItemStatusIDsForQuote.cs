/*
 * A named list of POLineItemStatusCodeIDs entries that adds no members of its own.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class AllPOLineItemStatusIDsForQuote : List<POLineItemStatusCodeIDs>
    {


    }
}
