using System;

namespace PrineDex
{
    /// <summary>
    /// A class used for grouping DiscounID and ClientId, mainly used when updating discount details in client discounts 
    /// </summary>
    public class ClientIDAndDiscountIDPair
    {
        /// <summary>
        /// Neither ID is checked, so Guid.Empty is accepted for both.
        /// </summary>
        public ClientIDAndDiscountIDPair(Guid clientID, Guid discountID)
        {
            ClientID = clientID;
            DiscountID = discountID;
        }

        /// <summary>
        /// Client ID
        /// </summary>
        public Guid ClientID { get; set; }
        /// <summary>
        /// Discount ID
        /// </summary>
        public Guid DiscountID { get; set; }
    }
}
