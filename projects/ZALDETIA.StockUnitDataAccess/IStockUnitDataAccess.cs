using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.StockUnits;

namespace ZALDETIA.StockUnitDataAccess
{
    /// <summary>
    /// Stock unit data access as the configurators and the data access layers hold it; the SQL
    /// Server one is SKURemoteDataAccessSQL.
    /// </summary>
    public interface IStockUnitDataAccess
    {
        /// <summary>A new instance on the same database, limited to BrandIDs (null: the same brands).</summary>
        IStockUnitDataAccess Clone(List<int> BrandIDs);

        StockUnitDescription GetStockUnitDescription(int BrandID, int SKUID);

        StockUnitDescriptionList GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(int LIMSKUID, int BrandID);

        int GetFirstHashCodeMatchID(StockUnitHashCode HashCode, ClientInfo Client, int BrandID, DateTime EffectiveDate);

        StockUnitPriceList GetStockUnitPricing(int SKUID, int BrandID, Guid ClientID, DateTime EffectiveDate);
    }
}
