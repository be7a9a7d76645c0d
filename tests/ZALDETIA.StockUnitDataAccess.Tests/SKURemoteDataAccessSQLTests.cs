/*
 * Tests of SKURemoteDataAccessSQL covering its brand-permission checks, its clone restrictions,
 * its search with an empty brand list and its mapping of a row onto a StockUnit. Each test builds
 * the object through Create, which passes the override client and allowed brands to Initialize,
 * then checks either the exception thrown or the result returned. The row-mapping test does not go
 * through Initialize at all: it builds an in-memory DataTable with the column names and types the
 * mapping reads, and hands the static fill method a reader already on that table's single row.
 */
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

        /// <summary>
        /// Copies the params brands into a new list for Initialize; the tests pass null as
        /// OverrideClient wherever no client override is wanted.
        /// </summary>
        private static SKURemoteDataAccessSQL Create(ClientInfo OverrideClient, params int[] AllowedBrands)
        {
            var oData = new SKURemoteDataAccessSQL();
            oData.Initialize(ConnStr, OverrideClient, new List<int>(AllowedBrands));
            return oData;
        }

        [Fact]
        public void ReadingABrandOutsideTheAllowedListThrows()
        {
            // The only allowed brand is 7, so any call that names another brand should be refused.
            var oData = Create(null, 7);
            // Brand 3 is outside {7}, so the call throws ApplicationException.
            Assert.Throws<ApplicationException>(() => oData.GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(1, 3));
            // A list that holds the allowed 7 and the disallowed 3 still throws, so one brand
            // outside the list is enough to refuse the whole request.
            Assert.Throws<ApplicationException>(() => oData.GetStockUnitDescriptions(new[] { 7, 3 }, true, null, null));
        }

        [Fact]
        public void CloneKeepsTheAllowedBrandsAndCannotWidenThem()
        {
            IStockUnitDataAccess oData = Create(null, 1);
            // The clone's list includes 5, which the original's {1} does not allow, so the clone
            // is refused rather than widened.
            Assert.Throws<ApplicationException>(() => oData.Clone(new List<int> { 1, 5 }));
            // A null list gives a clone with the original's allowed brands, which is why brand 5
            // is still refused on the clone below.
            IStockUnitDataAccess oClone = oData.Clone(null);
            Assert.Throws<ApplicationException>(() => oClone.GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(1, 5));
        }

        [Fact]
        public void SearchWithNoBrandsFindsNothingAndUsesTheOverrideClient()
        {
            var oOverride = new ClientInfo { ClientID = Guid.NewGuid() };
            var oData = Create(oOverride, 2);
            // The empty brand array is the case under test. The fresh ClientInfo is there to show
            // that it gets replaced.
            var oOptions = new StockUnitDescriptionSearchOptions { BrandIDs = new int[0], ClientInfo = new ClientInfo() };
            // With no brands to search, the result is an empty collection.
            Assert.Empty(oData.GetStockUnitDescriptions(oOptions));
            // The options' ClientInfo now holds the very override instance given to Create, not a
            // copy.
            Assert.Same(oOverride, oOptions.ClientInfo);
        }

        [Fact]
        public void AStockUnitRowFillsTheUnitFromItsColumns()
        {
            var table = new System.Data.DataTable();
            foreach (string name in new[] { "ID", "StockUnitLevel", "ConfiguratorType", "BrandID", "UnitConfigHashCodeCheckDigit", "Version" })
                table.Columns.Add(name, typeof(int));
            foreach (string name in new[] { "SKUNumber", "Token", "OriginalDescription", "OverrideDescription", "UnitConfigHashCode", "Notes", "ReferenceDrawing", "IntegrationID" })
                table.Columns.Add(name, typeof(string));
            table.Columns.Add("MigrationID", typeof(Guid));
            table.Columns.Add("ClientID", typeof(Guid));
            table.Columns.Add("UnitConfigurationComp", typeof(byte[]));
            foreach (string name in new[] { "LastModified", "EffectiveFrom", "EffectiveTo" })
                table.Columns.Add(name, typeof(DateTime));
            table.Columns.Add("StockUnitStatus", typeof(byte));
            var client = Guid.NewGuid();
            // Values go in column order: the ints 12, 2, 4, 7, 9 and 3 fill ID through Version,
            // EffectiveFrom is 1 February and EffectiveTo is null.
            table.Rows.Add(12, 2, 4, 7, 9, 3, "SKU-12", null, "Oak door", null, "H", null, null, "INT-12",
                Guid.Empty, client, null, new DateTime(2026, 1, 2), new DateTime(2026, 2, 1), null, (byte)0);

            var unit = new StockUnit();
            using (var reader = table.CreateDataReader())
            {
                // Read must come first so the reader sits on the row before the fill method reads
                // its columns.
                reader.Read();
                SKURemoteDataAccessSQL.FillStockUnitFromDataReader(unit, reader);
            }

            // The ID column lands in SKUID; the other five ints keep their column names.
            Assert.Equal(new[] { 12, 2, 4, 7, 9, 3 }, new[] { unit.SKUID, unit.StockUnitLevel, unit.ConfiguratorType, unit.BrandID, unit.UnitConfigHashCodeCheckDigit, unit.Version });
            Assert.Equal(new[] { "SKU-12", "Oak door", null, "H", "INT-12" }, new[] { unit.SKUNumber, unit.OriginalDescription, unit.OverrideDescription, unit.UnitConfigHashCode, unit.IntegrationID });
            Assert.Equal(client, unit.ClientID);
            Assert.Equal(new DateTime(2026, 2, 1), unit.EffectiveFrom);
            // A null EffectiveTo comes back as DateTime.MinValue, not as an exception.
            Assert.Equal(DateTime.MinValue, unit.EffectiveTo);
            // A StockUnitStatus byte of 0 maps to InActive.
            Assert.Equal(StockUnitStatuses.InActive, unit.Status);
        }
    }
}
