using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class POLineItemStatusCodeIDs
    {
        public Guid POLineItemID { get; set; }
        public int StatusCode1ID { get; set; }
        public int StatusCode2ID { get; set; }

    }
}
