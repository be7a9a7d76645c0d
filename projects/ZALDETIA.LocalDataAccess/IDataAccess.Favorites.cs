using System;
using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.IDataAccess
{
    /// <summary>What the favorites window asks of the quote store: the brands a user may configure for a client.</summary>
    public partial interface IDataAccess
    {
        List<int> GetBrandsAllowed(BrandFilterType BrandFilter, Guid UserID, Guid? ClientID, bool ActiveBrandsOnly);
    }
}
