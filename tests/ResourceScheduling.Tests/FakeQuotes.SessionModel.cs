using System;
using TormeVex;

namespace ResourceScheduling.Tests
{
    /// <summary>The quote store's favorites (the business logic's configuration session asks for them); the scheduler's tests use none.</summary>
    internal partial class FakeQuotes
    {
        public Favorite GetUserFavorite(int favoriteID, bool loadUnitConfiguration) => throw new NotSupportedException();
    }
}
