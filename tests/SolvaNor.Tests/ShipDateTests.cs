/*
 * Checks how SolvaNor turns an order time, a client's delivery zones, excluded days and a lead
 * time into valid ship dates, and how those dates reach a quote and a date picker. The helpers
 * build a Wednesday zone with a noon cutoff and a quote whose nested line carries the lead time. A
 * third helper returns only the ship dates up to a bound 17 days after the fixed Monday. The quote
 * tests put the order time into the extra field at index 9 in the invariant "G" form, then read
 * back what CalculateShipDate wrote into the header and the field at index 7.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using PrineDex;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Controls.ZALDETIACalendarControl;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace SolvaNor.Tests
{
    public class ShipDateTests
    {
        /// <summary>
        /// Every date in these tests is counted from this Monday, so Monday.AddDays(2), (9) and
        /// (16) are its Wednesdays.
        /// </summary>
        private static readonly DateTime Monday = new DateTime(2026, 1, 5);

        /// <summary>
        /// Only Wednesday is set, so a weekly zone delivers on days 2, 9 and 16 from Monday; the
        /// start date stays default unless a bi-weekly test gives the day its count starts from.
        /// </summary>
        private static ClientDeliveryZone WednesdayZone(RecurrenceType recurrence = RecurrenceType.Weekly, DateTime start = default(DateTime))
        {
            return new ClientDeliveryZone { Name = "North", Wednesday = true, CutoffTime = new TimeSpan(12, 0, 0), Reccurrence = recurrence, EffectiveStartDate = start };
        }

        /// <summary>
        /// The bound Monday.AddDays(17) keeps the third Wednesday, day 16, and nothing after it;
        /// the excluded days are wrapped into an ExcludedDatesList one entry per day.
        /// </summary>
        private static List<DateTime> ShipDates(DateTime orderTime, ClientDeliveryZone zone, int leadTime, params DateTime[] excluded)
        {
            ExcludedDatesList excludedDates = new ExcludedDatesList();
            excludedDates.AddRange(excluded.Select(day => new ExcludedDates { ExcludedDay = day }));
            return SolvaNor.GetValidShipDates(orderTime, new List<ClientDeliveryZone> { zone }, excludedDates, leadTime, Monday.AddDays(17), null)
                .Select(info => info.ShipDate).ToList();
        }

        [Fact]
        public void ValidShipDatesAreTheZoneDaysAfterLeadTimeWithoutExcludedDays()
        {
            ClientDeliveryZone first;
            // Excluding day 2 removes the first Wednesday, which a Monday 10:00 order with lead
            // time 2 reaches in the quote test below, so day 9 comes first here.
            ExcludedDatesList excluded = new ExcludedDatesList { new ExcludedDates { ExcludedDay = Monday.AddDays(2) } };
            List<ValidShipDateInfo> dates = SolvaNor.GetValidShipDates(Monday.AddHours(10), new List<ClientDeliveryZone> { WednesdayZone() }, excluded, 2, Monday.AddDays(17), null, out first);

            Assert.Equal(new[] { Monday.AddDays(9), Monday.AddDays(16) }, dates.Select(info => info.ShipDate));
            // The first date's delivery range holds only its own day.
            Assert.Equal(new[] { Monday.AddDays(9) }, dates[0].DeliveryDateRange);
            // With one zone given, the out argument must come back as that zone.
            Assert.Equal("North", first.Name);
        }

        [Fact]
        public void AnOrderAtTheCutoffMissesTheDate()
        {
            // Lead time 2: Wednesday the 14th must be ordered before noon on Tuesday the 13th.
            Assert.Equal(Monday.AddDays(9), ShipDates(Monday.AddDays(8).AddHours(11), WednesdayZone(), 2).First());
            // An order at 12:00 exactly is not before the noon cutoff, so day 9 is missed and the
            // next Wednesday, day 16, comes first.
            Assert.Equal(Monday.AddDays(16), ShipDates(Monday.AddDays(8).AddHours(12), WednesdayZone(), 2).First());
        }

        [Fact]
        public void BiWeeklyZoneShipsEveryOtherWeekFromItsStart()
        {
            // Counting two weeks from the zone's start on day 2, day 9 falls in an off week and is
            // skipped, leaving days 2 and 16.
            Assert.Equal(new[] { Monday.AddDays(2), Monday.AddDays(16) }, ShipDates(Monday.AddHours(10), WednesdayZone(RecurrenceType.BiWeekly, Monday.AddDays(2)), 3));
        }

        [Fact]
        public void ClientWithoutZonesHasNoShipDate()
        {
            // With no zone there is no day to ship on, whatever the lead time or bound.
            Assert.Empty(SolvaNor.GetValidShipDates(Monday, new List<ClientDeliveryZone>(), new ExcludedDatesList(), 1, Monday.AddDays(30), null));
        }

        /// <summary>
        /// The top line item has lead time 1 and its child the given one; with 2, the first date
        /// from Monday 10:00 is day 2, as the tests below expect.
        /// </summary>
        private static clsQuotation Quote(int leadTime)
        {
            clsQuotation quote = new clsQuotation { QuoteHeader = new clsQuoteHeader() };
            clsLineItemMaster master = new clsLineItemMaster();
            master.LineItems.Add(new clsLineItem { LeadTime = 1 });
            master.LineItems[0].LineItems.Add(new clsLineItem { LeadTime = leadTime });
            quote.AddLineItemMaster(master);
            return quote;
        }

        [Fact]
        public void CalculateShipDateWritesTheFirstValidDateIntoTheQuoteHeader()
        {
            clsQuotation quote = Quote(2);
            // CalculateShipDate reads the order time from this field, in the same invariant "G"
            // form UpdateOriginalSubmissionTime writes there.
            quote.ExtraFields[9] = Monday.AddHours(10).ToString("G", CultureInfo.InvariantCulture);

            // With DateTime.MinValue passed as the current date, the first valid date, day 2, is
            // taken.
            SolvaNor.CalculateShipDate(quote, new ExcludedDatesList(), new List<ClientDeliveryZone> { WednesdayZone() }, Monday.AddDays(17), DateTime.MinValue, null);

            Assert.Equal(Monday.AddDays(2), SolvaNor.GetEstimatedShipDateFromQuoteHeader(quote));
            // The extra field at index 7 gets the same date as invariant text, and the header XML
            // names the zone the date came from.
            Assert.Equal(Monday.AddDays(2).ToString(CultureInfo.InvariantCulture), quote.ExtraFields[7]);
            Assert.Contains("<DeliveryZone>North</DeliveryZone>", quote.QuoteHeader.QuoteHeaderXML);

            // A later run that finds no date clears what the first one wrote.
            SolvaNor.CalculateShipDate(quote, new ExcludedDatesList(), new List<ClientDeliveryZone>(), Monday.AddDays(17), DateTime.MinValue, null);
            Assert.Equal(DateTime.MinValue, SolvaNor.GetEstimatedShipDateFromQuoteHeader(quote));
            Assert.Equal(string.Empty, quote.ExtraFields[7]);
        }

        [Fact]
        public void AChosenShipDateIsKeptWhenTheQuoteIsRecalculatedOnADayFirstMachine()
        {
            clsQuotation quote = Quote(2);
            quote.ExtraFields[9] = Monday.AddHours(10).ToString("G", CultureInfo.InvariantCulture);
            // Day 9 is stored as the chosen date with an empty delivery range; it is valid but not
            // the first date, so getting it back shows the current date is kept over day 2.
            SolvaNor.SetCustomQuoteHeaderInformation(quote, new ValidShipDateInfo { ShipDate = Monday.AddDays(9), DeliveryDateRange = new List<DateTime>() }, null);
            // The thread's culture is saved and set back in finally, so the en-GB setting cannot
            // reach later tests on this thread.
            CultureInfo culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            try
            {
                // As GarvaFen does on opening a saved quote: the header's date is the current one.
                System.Threading.Thread.CurrentThread.CurrentCulture = new CultureInfo("en-GB");
                // The date read from the header goes back in as the current date under a day-first
                // culture; the expected day 9 shows it reads the same as it was written.
                SolvaNor.CalculateShipDate(quote, new ExcludedDatesList(), new List<ClientDeliveryZone> { WednesdayZone() }, Monday.AddDays(17), SolvaNor.GetEstimatedShipDateFromQuoteHeader(quote), null);
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }

            Assert.Equal(Monday.AddDays(9), SolvaNor.GetEstimatedShipDateFromQuoteHeader(quote));
        }

        [Fact]
        public void ShipDatePickerAllowsOnlyValidDatesUnlessRushIsOverridden()
        {
            // A fresh temporary folder holds the SQLite database the data access object opens, so
            // runs share no state.
            string folder = Path.Combine(Path.GetTempPath(), "solvanor" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // The user's security XML carries CALRILIN_OverrideShipDate set to 1, the right
                // the rush case at the end runs with.
                clsApplicationObject appObject = new clsApplicationObject
                {
                    User = new clsUser { SecurityXML = "<Security><CALRILIN_OverrideShipDate Value=\"1\" /></Security>" },
                    AppConfig = new clsApplicationConfiguration(),
                    DataAccess = new clsDataAccess(BrandDatabaseType.SqlLite, Path.Combine(folder, "BrabeRen.db3"), folder, Guid.NewGuid(), new LocalDataAccessConfiguration(), new CacheOptions())
                };
                clsQuotation quote = Quote(1);
                // The picker starts with a value three days ahead, so the test can see it cleared
                // when no date is valid.
                DatePicker picker = new DatePicker { Value = DateTime.Today.AddDays(3) };
                // A zone that delivers on a day other than today (on a Wednesday the Wednesday zone would deliver today).
                ClientDeliveryZone zone = DateTime.Today.DayOfWeek == DayOfWeek.Wednesday
                    ? new ClientDeliveryZone { Name = "North", Thursday = true, CutoffTime = new TimeSpan(12, 0, 0), Reccurrence = RecurrenceType.Weekly }
                    : WednesdayZone();

                // With no days allowed from today on, only the order day stays open and the value is cleared.
                SolvaNor.SetShipDateRestrictions(DateTime.Today, new List<ClientDeliveryZone> { zone }, picker, quote, appObject);
                Assert.Equal(DateTime.Today, picker.ExcludedDays.MinDate);
                Assert.Equal(DateTime.Today, picker.ExcludedDays.MaxDate);
                // The picker's Tag holds the list of valid ship dates, here empty.
                Assert.Empty((List<ValidShipDateInfo>)picker.Tag);
                Assert.Equal(DateTime.MinValue, picker.Value);

                quote.Rush = true;
                SolvaNor.SetShipDateRestrictions(DateTime.Today, new List<ClientDeliveryZone> { zone }, picker, quote, appObject);
                // With Rush set, the upper limit is lifted to DateTime.MaxValue.
                Assert.Equal(DateTime.MaxValue, picker.ExcludedDays.MaxDate);
            }
            finally
            {
                // Clearing SQLite's connection pools lets go of the database file so the folder
                // can be deleted.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }
    }
}
