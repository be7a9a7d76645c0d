using System;
using System.Collections.Generic;
using TormeVex;

namespace ResourceScheduling.Tests
{
    /// <summary>The quote store's member the favorites window asks for; the scheduler's tests use none.</summary>
    internal partial class FakeQuotes
    {
        public List<int> GetBrandsAllowed(BrandFilterType BrandFilter, Guid UserID, Guid? ClientID, bool ActiveBrandsOnly) => throw new NotSupportedException();
    }
}
