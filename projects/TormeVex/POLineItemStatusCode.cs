/*
 * One PO line item status code, given as an integer ID and a name.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class POLineItemStatusCode
    {
        public int ID { get; set; }
        public string Name { get; set; }

    }
}
