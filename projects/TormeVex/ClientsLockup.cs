/*
 * Holds one client's Lockup with its cost and an expiration date.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientsLockup
    {
        public Guid ClientID { get; set; }
        public TormeVex.Lockup Lockup { get; set; }
        public double Cost { get; set; }
        public DateTime ExpirationDate { get; set; }

    }
}
