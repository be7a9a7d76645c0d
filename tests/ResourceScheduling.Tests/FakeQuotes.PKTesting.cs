using System;

namespace ResourceScheduling.Tests
{
    /// <summary>The quote store's client members PK testing asks for; the scheduler's tests use none.</summary>
    internal partial class FakeQuotes
    {
        public string GetUserClientSecurity(Guid clientID) => throw new NotSupportedException();
        public System.Data.DataSet GetClientShippingDefault(Guid ClientID) => throw new NotSupportedException();
    }
}
