using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.StockUnits;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.StockUnitDataAccess
{
    /// <summary>
    /// Stand-in for the local stock unit store (an Access database under Configurators\SKU\SKU2\pk1\ of the
    /// MDB path, which nothing here can read): it holds no stock units, so a local session finds none, as
    /// SKURemoteDataAccessSQL answers for a database without them.
    /// </summary>
    public class SKULocalDataAccess : IStockUnitDataAccess
    {
        private string appMDBPath;
        private ClientInfo client;
        private clsApplicationConfiguration appConfig;

        public void Initialize(string AppMDBPath, ClientInfo clientOverride, clsApplicationConfiguration AppConfig)
        {
            appMDBPath = AppMDBPath;
            client = clientOverride;
            appConfig = AppConfig;
        }

        public IStockUnitDataAccess Clone(List<int> BrandIDs)
        {
            var copy = new SKULocalDataAccess();
            copy.Initialize(appMDBPath, client, appConfig);
            return copy;
        }

        public StockUnitDescription GetStockUnitDescription(int BrandID, int SKUID)
        {
            return null;
        }

        public StockUnitDescriptionList GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(int LIMSKUID, int BrandID)
        {
            return new StockUnitDescriptionList();
        }

        public int GetFirstHashCodeMatchID(StockUnitHashCode HashCode, ClientInfo Client, int BrandID, DateTime EffectiveDate)
        {
            return 0;
        }

        public StockUnitPriceList GetStockUnitPricing(int SKUID, int BrandID, Guid ClientID, DateTime EffectiveDate)
        {
            return new StockUnitPriceList();
        }
    }
}
