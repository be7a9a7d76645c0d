/*
 * Carries the state of copying discounts from one client to others: the connection string, user
 * and source client given at construction, the discounts found, checkbox wrappers for choosing
 * among them, the target clients and a Done flag.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace PrineDex
{
    /// <summary>
    /// Used for copying discounts from one client to another
    /// </summary>
    public class CopyDiscountsInfo
    {
        public CopyDiscountsInfo(string connectionString, Guid userID, Guid clientID)
        {
            ConnectionString = connectionString;
            UserID = userID;
            ClientID = clientID;
            // Only SelectableDiscounts is created here; Discounts and SelectedClients stay null
            // until they are assigned.
            SelectableDiscounts = new List<SelectableItemWrapper<ClientCompanyDiscount>>();
        }

        public string ConnectionString;
        public Guid UserID;

        public List<ClientCompanyDiscount> Discounts { get; set; }
        public List<SelectableItemWrapper<ClientCompanyDiscount>> SelectableDiscounts { get; set; }
        public List<AlveVioClient> SelectedClients { get; set; }
        public Guid ClientID { get; set; }
        public bool Done { get; set; }
    }
}
