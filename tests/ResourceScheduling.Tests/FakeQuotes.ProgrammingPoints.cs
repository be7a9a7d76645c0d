/*
 * Adds client shipping, integration ID, setup charge and discount date lookups to the fake quote
 * store; each one throws NotSupportedException when it is called.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TormeVex;

namespace ResourceScheduling.Tests
{
    /// <summary>The quote store's members the customer's programming points ask for; the scheduler's tests use none.</summary>
    internal partial class FakeQuotes
    {
        public DataSet GetClientShipping(Guid ClientID) => throw new NotSupportedException();
        public string GetClientIntegrationID(Guid ClientID) => throw new NotSupportedException();
        public ShippingBranch GetShippingBranch(Guid ID) => throw new NotSupportedException();
        public CustomSetupChargeList GetCustomSetupCharges(bool bIncludeDeleted) => throw new NotSupportedException();
        /// <summary>
        /// The dictionary's type is given only so the signature matches.
        /// </summary>
        public Dictionary<string, List<ClientDiscountEffectiveDate>> GetClientDiscountEffectiveDates(Guid clientId) => throw new NotSupportedException();
    }
}
