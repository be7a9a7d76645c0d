/*
 * Fills a DataRow through the private FillSetupChargeRow, called by reflection, and checks which
 * column each of the charge's values lands in. Every column is typed object, so the fill may store
 * any value and the assertions compare exact boxed types: float, int and decimal. The row is
 * seeded with a stored description and a vendor, to show which values the fill keeps and which it
 * overwrites.
 */
using System;
using System.Data;
using System.Reflection;
using TormeVex;
using Xunit;

namespace ZALDETIA.RemoteDataAccessSQL.Tests
{
    /// <summary>A quote's setup charge as SaveSetupCharges writes its QuoteSetupCharges row.</summary>
    public class SetupChargeRowTests
    {
        /// <summary>
        /// If the fill writes a column that is not named here, DataRow's indexer throws
        /// ArgumentException, so this list must cover every column it writes.
        /// </summary>
        private const string Columns = "BrandID Custom CustomSetupChargeEdited CustomSetupChargeID CustomSetupChargeType CustomerPrice DealerFreight DealerFreightTaxable DealerHandling DealerHandlingTaxable DealerMarkupAmt DealerMarkupPct DealerMisc DealerMiscTaxable DealerPrice DealerTaxable DealerVendorID Description FreightCharge FreightPct FreightTaxable LaborBucketAmt LaborBucketPct LaborTaxable ListPrice MarkupAmt MarkupPct Name OriginalDealerPrice OverrideDealerPrice ProductCode QuoteID SetupChargeID SurtaxAmount Tax1 Tax2 Tax3 Tax4 TwoStepMarkupAmt TwoStepMarkupPct TwoStepPrice";

        /// <summary>
        /// Each value goes to the column LoadSetupCharges reads it back from (the two-step markup's
        /// amount and percent apart); a blank description keeps the stored one, and no vendor is NULL.
        /// </summary>
        [Fact]
        public void ChargeRowTakesEachValueToItsColumn()
        {
            DataTable table = new DataTable();
            foreach (string column in Columns.Split(' '))
                table.Columns.Add(column, typeof(object));
            DataRow row = table.NewRow();
            row["Description"] = "Stored";
            // A vendor is seeded in the row; because the charge names none, the fill overwrites it
            // with DBNull.
            row["DealerVendorID"] = Guid.NewGuid();
            Guid quoteID = Guid.NewGuid();
            // The whitespace-only Description counts as blank, so "Stored" survives. LaborTaxable
            // true is written as the int 1. TotalSurtaxAmt goes to the SurtaxAmount column, whose
            // name differs from the property.
            SetupCharge charge = new SetupCharge { Name = "Crating", Description = " ", TwoStepMarkupAmt = 40f, TwoStepMarkupPct = 12.5f, LaborTaxable = true, TotalSurtaxAmt = 3.25m };

            typeof(RemoteDataAccessSQL).GetMethod("FillSetupChargeRow", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(new RemoteDataAccessSQL(), new object[] { charge, quoteID, row });

            Assert.Equal(quoteID, row["QuoteID"]);
            // The two-step markup's amount (40) and percent (12.5) are given different values, so
            // a swap of their columns would fail these two checks.
            Assert.Equal(40f, row["TwoStepMarkupAmt"]);
            Assert.Equal(12.5f, row["TwoStepMarkupPct"]);
            Assert.Equal(1, row["LaborTaxable"]);
            Assert.Equal(3.25m, row["SurtaxAmount"]);
            Assert.Equal("Stored", row["Description"]);
            Assert.Equal(DBNull.Value, row["DealerVendorID"]);
        }
    }
}
