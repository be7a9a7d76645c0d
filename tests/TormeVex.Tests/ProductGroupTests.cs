/*
 * Exercises clsProductGroupsHelper on groups built in memory: visibility by include or exclude
 * lists, quote dates and business segments, the choice of a filter code from a group list,
 * per-stage availability, an XML round trip with client filtering, and the link-type flag helpers.
 * Group sets only the quote start and stop dates and leaves every other date at DateTime.MinValue.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using TormeVex.ProductGroups;
using Xunit;

namespace TormeVex.Tests
{
    public class ProductGroupTests
    {
        private static readonly Guid Client = new Guid("aaaaaaaa-0000-0000-0000-000000000001");
        private static readonly Guid Other = new Guid("aaaaaaaa-0000-0000-0000-000000000002");
        private static readonly DateTime Today = new DateTime(2024, 6, 15);

        private static clsProductGroup Group(int id, bool isInclude, DateTime startQuote, DateTime stopQuote, params Guid[] clients)
        {
            // A MinValue stop date sets no limit: open below has none and stays visible.
            return new clsProductGroup(id, "PG" + id, startQuote, DateTime.MinValue, DateTime.MinValue, stopQuote, DateTime.MinValue, DateTime.MinValue,
                isInclude, ProductGroupTypes.Normal, new List<Guid>(clients), new List<string>());
        }

        [Fact]
        public void AmIVisible_IncludeExcludeDatesAndSegments()
        {
            var open = Group(1, true, new DateTime(2024, 1, 1), DateTime.MinValue, Client);
            // Stops on 14 June, the day before Today, so it is closed.
            var closed = Group(2, true, new DateTime(2024, 1, 1), new DateTime(2024, 6, 14), Client);
            var excludesClient = Group(3, false, DateTime.MinValue, DateTime.MinValue, Client);
            // excludesOther names only Other, so it hides nothing from Client.
            var excludesOther = Group(4, false, DateTime.MinValue, DateTime.MinValue, Other);

            // With false as the first argument, even the closed group reports visible.
            Assert.True(clsProductGroupsHelper.AmIVisible(false, new List<clsProductGroup> { closed }, Today, Client, null));
            Assert.True(clsProductGroupsHelper.AmIVisible(true, new List<clsProductGroup> { open }, Today, Client, null));
            Assert.False(clsProductGroupsHelper.AmIVisible(true, new List<clsProductGroup> { closed }, Today, Client, null));
            Assert.False(clsProductGroupsHelper.AmIVisible(true, new List<clsProductGroup> { excludesClient }, Today, Client, null));
            Assert.True(clsProductGroupsHelper.AmIVisible(true, new List<clsProductGroup> { excludesOther }, Today, Client, null));
            // One open group that affects the client is enough, whatever follows it.
            Assert.True(clsProductGroupsHelper.AmIVisible(true, new List<clsProductGroup> { open, closed }, Today, Client, null));

            // Once open lists a segment, a caller in another segment no longer sees it; with no
            // segments listed, a null segment passed.
            open.BusinessSegmentsThisAppliesTo.Add("RES");
            Assert.False(clsProductGroupsHelper.AmIVisible(true, new List<clsProductGroup> { open }, Today, Client, "COM"));
            Assert.True(clsProductGroupsHelper.AmIVisible(true, new List<clsProductGroup> { open }, Today, Client, "RES"));
        }

        [Fact]
        public void GetReturnCodeFromProductGroupList_PrefersAVisibleGroup()
        {
            var helper = new clsProductGroupsHelper(Today.AddHours(15));
            // The constructor drops the time of day, so 15:00 on 15 June gives a compare date of
            // 15 June.
            Assert.Equal(Today, helper.CompareDate);
            var open = Group(1, true, new DateTime(2024, 1, 1), DateTime.MinValue, Client);
            // Starts on 1 July, after Today, so it is not yet open.
            var closed = Group(2, true, new DateTime(2024, 7, 1), DateTime.MinValue, Client);
            clsProductGroup chosen = null;

            // The closed group comes first, yet the visible one is returned and chosen.
            Assert.Equal(FilteringTypes.NotFiltered, helper.GetReturnCodeFromProductGroupList(new List<clsProductGroup> { closed, open }, ref chosen, Client));
            Assert.Same(open, chosen);

            Assert.Equal(FilteringTypes.FilteredBecauseOfProductGroupDates, helper.GetReturnCodeFromProductGroupList(new List<clsProductGroup> { closed }, ref chosen, Client));
            Assert.Same(closed, chosen);

            // An include group that does not name Other leaves it unfiltered, and chosen is reset
            // to null.
            Assert.Equal(FilteringTypes.NotFiltered, helper.GetReturnCodeFromProductGroupList(new List<clsProductGroup> { closed }, ref chosen, Other));
            Assert.Null(chosen);
        }

        [Fact]
        public void IsObjectAvailable_UsesTheDatesOfTheStage()
        {
            // IsObjectAvailable is given the date to test directly.
            var helper = new clsProductGroupsHelper(DateTime.MinValue);
            // The fifth date is the one the Ship stage reads: Ship opens on 1 July, counted from
            // that day itself, while Quote has no dates and stays open.
            var group = new clsProductGroup(1, "PG", DateTime.MinValue, DateTime.MinValue, new DateTime(2024, 7, 1),
                DateTime.MinValue, DateTime.MinValue, DateTime.MinValue, true, ProductGroupTypes.Normal, new List<Guid> { Client }, new List<string>());
            var list = new List<clsProductGroup> { group };

            Assert.True(helper.IsObjectAvailable(Today, Client, list, ProductGroupStages.Quote));
            Assert.False(helper.IsObjectAvailable(Today, Client, list, ProductGroupStages.Ship));
            Assert.True(helper.IsObjectAvailable(new DateTime(2024, 7, 1), Client, list, ProductGroupStages.Ship));
            Assert.False(helper.IsObjectAvailable(Today, Other, list, ProductGroupStages.Quote));
        }

        [Fact]
        public void ProductGroupXml_RoundTripsAndFiltersClients()
        {
            var group = Group(7, false, new DateTime(2024, 2, 3), new DateTime(2024, 9, 30), Client, Other);
            var sb = new StringBuilder();
            // The using block disposes the writer, flushing its output into sb before it is
            // parsed.
            using (XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings()))
            {
                new clsProductGroupsHelper(Today).WriteProductGroupXML(writer, new List<clsProductGroup> { group });
            }
            var doc = new XmlDocument();
            doc.LoadXml(sb.ToString());

            // Guid.Empty keeps every client on read, and a real Guid keeps only that client in
            // each group's list.
            List<clsProductGroup> all = clsProductGroupsHelper.ReadProductGroupXML(doc.DocumentElement, Guid.Empty);
            List<clsProductGroup> one = clsProductGroupsHelper.ReadProductGroupXML(doc.DocumentElement, Other);

            Assert.Equal(7, all[0].ID);
            Assert.Equal("PG7", all[0].Name);
            Assert.False(all[0].IsInclude);
            Assert.Equal(new DateTime(2024, 9, 30), all[0].StopQuoteDate);
            Assert.Equal(new[] { Client, Other }, all[0].ClientList);
            Assert.Equal(new[] { Other }, one[0].ClientList);
            // A null element yields an empty list.
            Assert.Empty(clsProductGroupsHelper.ReadProductGroupXML(null, Guid.Empty));
        }

        [Fact]
        public void LinkedObjectFlags_MapEachLinkTypeToItsOwnBit()
        {
            // Each link type maps to its own bit, so two can be combined with |.
            LinkedObjectsForProductGroupsFlags used = LinkedObjectsForProductGroupStatic.ConvertToFlags(LinkedObjectsForProductGroups.Question)
                | LinkedObjectsForProductGroupStatic.ConvertToFlags(LinkedObjectsForProductGroups.GrilleType);

            Assert.True(LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Question, used));
            Assert.True(LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleType, used));
            Assert.False(LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSet, used));
            // The check needs every bit of the first argument in used; Answer is missing, so
            // Question | Answer fails.
            Assert.False(LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Question | LinkedObjectsForProductGroupsFlags.Answer, used));
            // A value with no matching link type maps to None.
            Assert.Equal(LinkedObjectsForProductGroupsFlags.None, LinkedObjectsForProductGroupStatic.ConvertToFlags((LinkedObjectsForProductGroups)999));
        }
    }
}
