/*
 * One line item ID, as held in a setup charge's LineItems list.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class SetupChargeLineItem
    {
        public Guid LineItemID { get; set; }

    }
}
