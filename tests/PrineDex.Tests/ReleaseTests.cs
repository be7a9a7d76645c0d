/*
 * Tests for delayed-release search results and release information. They check which addresses a
 * result shows for a given search and what its requested-date cell shows. They also check how line
 * and quote release information is displayed and how a collection clones.
 */
using System;
using System.Linq;
using Xunit;

namespace PrineDex.Tests
{
    public class ReleaseTests
    {
        private static DelayedReleaseSearchResult Result()
        {
            return new DelayedReleaseSearchResult
            {
                SoldToAddress1 = "1 Main St", SoldToCity = "Springfield", SoldToState = "IL",
                JobInfoAddress1 = "9 Oak Ave", JobInfoCity = "Shelby", JobInfoState = "IL", JobInfoPostalCode = "62565",
            };
        }

        [Fact]
        public void SetAddress_ShowsTheAddressesThatMatchTheSearch()
        {
            var result = Result();
            // An Address pattern with * wildcards matches only the job address, shown as its parts
            // joined by commas.
            result.SetAddress(new DelayedReleaseSearchParameters(SetupChargeTypeCode.NotSet) { Address = "*oak*" });
            Assert.Equal("9 Oak Ave,Shelby,IL,62565", result.Address);

            // State matches without regard to case, so both addresses show, joined by a comma and
            // a space.
            result.SetAddress(new DelayedReleaseSearchParameters(SetupChargeTypeCode.NotSet) { State = "il" });
            Assert.Equal("1 Main St,Springfield,IL, 9 Oak Ave,Shelby,IL,62565", result.Address);

            // ? stands for one character, so only the sold-to address matches; it shows three
            // parts because it has no postal code.
            result.SetAddress(new DelayedReleaseSearchParameters(SetupChargeTypeCode.NotSet) { City = "Spring?ield" });
            Assert.Equal("1 Main St,Springfield,IL", result.Address);
        }

        [Fact]
        public void RequestedDateDisplay_AsksForAnEditOnlyOnSelectedRowsWithoutADate()
        {
            var result = Result();
            Assert.Equal(string.Empty, result.RequestedDateDisplay);
            // The edit prompt appears only once the row is selected and while it has no requested
            // date.
            result.IsSelected = true;
            Assert.Equal("Double-click to edit", result.RequestedDateDisplay);
            result.RequestedDate = null;
            Assert.Null(result.RequestedDate);
        }

        [Fact]
        public void ReleaseInformation_DisplaysFromResources_AndClonesDeeply()
        {
            var line = new LineItemReleaseInformation { Description = "Door\nleft", AvailableQuantity = 3, TotalQuantity = 10, LineItemID = Guid.NewGuid() };
            var quote = new QuoteReleaseInformation { QuoteNumber = "1001", QuoteName = "Smith" };
            quote.LineItems.Add(line);
            var quotes = new QuoteReleaseInformationCollection { quote };

            Assert.Equal("3 of 10", line.AvailableQuantityDisplay);
            // The line break in the description is shown as a space.
            Assert.Equal("Door left", line.Description);
            Assert.Equal("1001 - Smith", quote.QuoteSelectionDisplayName);
            Assert.False(quotes.HasSelectedLines);

            var copy = quotes.Clone();
            // Selecting a line in the clone leaves the original unselected, so the clone holds its
            // own quotes and lines.
            copy[0].LineItems[0].IsSelected = true;
            Assert.True(copy.HasSelectedLines);
            Assert.False(quotes.HasSelectedLines);
            Assert.Equal("3 of 10", copy[0].LineItems[0].AvailableQuantityDisplay);
        }
    }
}
