using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.StockUnits;
using Xunit;
using ZALDETIA.StockUnitDataAccess;

namespace ZALDETIA.StockUnitDataAccess.Tests
{
    // SQL Server can't be had here: these cover the rules that run before any query, so the
    // connection string below is never opened.
    public class SKURemoteDataAccessSQLTests
    {
        private const string ConnStr = "Server=127.0.0.1,1;Database=StockUnits;Connect Timeout=1";

        private static SKURemoteDataAccessSQL Create(ClientInfo OverrideClient, params int[] AllowedBrands)
        {
            var oData = new SKURemoteDataAccessSQL();
            oData.Initialize(ConnStr, OverrideClient, new List<int>(AllowedBrands));
            return oData;
        }

        [Fact]
        public void ReadingABrandOutsideTheAllowedListThrows()
        {
            var oData = Create(null, 7);
            Assert.Throws<ApplicationException>(() => oData.GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(1, 3));
            Assert.Throws<ApplicationException>(() => oData.GetStockUnitDescriptions(new[] { 7, 3 }, true, null, null));
        }

        [Fact]
        public void CloneKeepsTheAllowedBrandsAndCannotWidenThem()
        {
            IStockUnitDataAccess oData = Create(null, 1);
            Assert.Throws<ApplicationException>(() => oData.Clone(new List<int> { 1, 5 }));
            IStockUnitDataAccess oClone = oData.Clone(null);
            Assert.Throws<ApplicationException>(() => oClone.GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(1, 5));
        }

        [Fact]
        public void SearchWithNoBrandsFindsNothingAndUsesTheOverrideClient()
        {
            var oOverride = new ClientInfo { ClientID = Guid.NewGuid() };
            var oData = Create(oOverride, 2);
            var oOptions = new StockUnitDescriptionSearchOptions { BrandIDs = new int[0], ClientInfo = new ClientInfo() };
            Assert.Empty(oData.GetStockUnitDescriptions(oOptions));
            Assert.Same(oOverride, oOptions.ClientInfo);
        }
    }
}
