using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Discounts
    {
        public Guid DiscountID { get; set; }

    }
}
