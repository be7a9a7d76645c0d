using System;

namespace ResourceScheduling.Tests
{
    /// <summary>The quote store's client and price book members the test harness asks for; the scheduler's tests use none.</summary>
    internal partial class FakeQuotes
    {
        public TormeVex.clsPriceBookList GetPriceBooks(bool ShowAll, Guid ClientID, DateTime effectiveDate) => throw new NotSupportedException();
        public TormeVex.Preferences.QuotingPreferences GetClientPreferences(Guid ClientID) => throw new NotSupportedException();
        public TormeVex.Quotation.MarkupTypes GetClientMarkupType(Guid ClientID) => throw new NotSupportedException();
        public TormeVex.NameValue.NameGUIDList GetClientsForUser(Guid UserID, bool bManufacturer, bool DisplayIntegrationID, TormeVex.ClientFilter filter) => throw new NotSupportedException();
    }
}
