/*
 * Pairs two status code IDs with a PO line item; the two-argument constructor leaves POLineItemID
 * at Guid.Empty for the caller to set.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class POLineItemStatusCodeIDs
    {
        public POLineItemStatusCodeIDs()
        {
        }

        public POLineItemStatusCodeIDs(int statusCode1ID, int statusCode2ID)
        {
            StatusCode1ID = statusCode1ID;
            StatusCode2ID = statusCode2ID;
        }

        public Guid POLineItemID { get; set; }
        public int StatusCode1ID { get; set; }
        public int StatusCode2ID { get; set; }

    }
}
