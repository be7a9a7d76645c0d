/*
 * Plain record linking a promotion's integer ID to a client Guid.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PromotionClient
    {
        public int PromotionID { get; set; }
        public Guid ClientID { get; set; }

    }
}
