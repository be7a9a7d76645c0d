using System;

namespace ResourceScheduling.Tests
{
    /// <summary>The quote store's client name the bid sheet's units step asks for; the scheduler's tests use none.</summary>
    internal partial class FakeQuotes
    {
        public string GetClientName(Guid ClientID) => throw new NotSupportedException();
    }
}
