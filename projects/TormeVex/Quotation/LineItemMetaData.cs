/*
 * Holds a line item's object as a single string, with no logic.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class LineItemMetaData
    {
        public string LineItemObject { get; set; }

    }
}
