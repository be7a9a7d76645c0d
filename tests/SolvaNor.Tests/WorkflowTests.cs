/*
 * Checks SolvaNor's workflow rules on quotes: which line extra data sets the delayed order, super
 * service and deferred flags, and which triggers a super service review lists. It also covers how
 * extra fields and the original submission time are kept, how the header's custom control XML
 * changes, and how a user's clients are narrowed by licence. Lines are built from name and value
 * pairs under one line item master. ResetLIMExtraFieldsOnQuote runs before flags are read, since
 * the tests expect them to follow the extra data only after a reset. The licence test swaps in a
 * server class holding licences in memory.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace SolvaNor.Tests
{
    public class WorkflowTests
    {
        /// <summary>
        /// Arguments are read in pairs, name then value, so an odd count throws on the missing
        /// value.
        /// </summary>
        private static clsLineItem Line(params string[] extraData)
        {
            clsLineItem line = new clsLineItem();
            for (int i = 0; i < extraData.Length; i += 2)
            {
                line.ExtraDataClass.ExtraFields.Add(new clsNameValue(extraData[i], extraData[i + 1]));
            }
            return line;
        }

        private static clsQuotation Quote(params clsLineItem[] lines)
        {
            // The header XML and the notes start as minimal documents rather than empty strings.
            clsQuotation quote = new clsQuotation { QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader /></QuoteHeaderData></QuoteHeaderXML>" }, Notes = "<notes />" };
            clsLineItemMaster master = new clsLineItemMaster();
            master.LineItems.AddRange(lines);
            quote.AddLineItemMaster(master);
            return quote;
        }

        [Fact]
        public void ExtraDataSetsTheDelayReviewAndDeferredLineFlags()
        {
            // The first line carries every flag entry and the second none, yet the second is
            // expected to end with "DS" in its extra field at index 10.
            clsQuotation quote = Quote(Line("DelayOrder", "1", "ReviewRequired", "1", "defer", "x"), Line());

            SolvaNor.ResetLIMExtraFieldsOnQuote(quote);

            clsLineItemMaster master = quote.LineItemMasters[0];
            Assert.True(SolvaNor.IsMatchDelayedOrderWorkflow(quote));
            Assert.True(SolvaNor.CheckLineItemExtraFieldSuperServiceFlag(master.LineItems[0]));
            Assert.False(SolvaNor.CheckLineItemExtraFieldSuperServiceFlag(master.LineItems[1]));
            Assert.Equal("DS", master.LineItems[1].ExtraFields[10]);

            // Removing the delay entry clears the flag on the next reset.
            master.LineItems[0].ExtraDataClass.ExtraFields.RemoveAt(0);
            SolvaNor.ResetLIMExtraFieldsOnQuote(quote);
            Assert.False(SolvaNor.IsMatchDelayedOrderWorkflow(quote));
        }

        [Fact]
        public void SuperServiceWorkflowListsEveryTrigger()
        {
            clsApplicationObject appObject = new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration() };
            // The lower-case name still counts as the ReviewRequired question, so names are
            // matched without regard to case.
            clsLineItem line = Line("reviewrequired", "1");
            line.OverrideDealerPrice = true;
            line.Warranties.Add(new LineItemWarranty());
            clsQuotation quote = Quote(line);
            // With the price override, the line's warranty and the warranty child type, the
            // expected list joins three triggers with ";" in the order price, question, warranty.
            quote.ChildType = ChildQuoteTypes.Warranty;
            SolvaNor.ResetLIMExtraFieldsOnQuote(quote);
            string triggers = null;

            Assert.True(SolvaNor.IsMatchSuperServiceWorkflow(quote, appObject, ref triggers));
            Assert.Equal("OverrideDealerPrice;ReviewRequired question;Warranty", triggers);
            Assert.True(SolvaNor.IsLineItemMatchSuperServiceWorkflow(quote, appObject, line));

            // An EDI order ignores price overrides, and the manufacturer skips the warranty check.
            quote.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><CreateByEDI>TRUE</CreateByEDI></QuoteHeaderXML>";
            appObject.User.Manufacturer = true;
            Assert.True(SolvaNor.IsMatchSuperServiceWorkflow(quote, appObject, ref triggers));
            Assert.Equal("ReviewRequired question", triggers);
        }

        [Fact]
        public void ExtraField4IsHandedOnToACopyOnlyOnce()
        {
            clsQuotation quote = new clsQuotation();
            // The field at index 3 holds "A1" followed by "|True".
            quote.ExtraFields[3] = "A1|True";

            SolvaNor.HandleExtraField4OnAlternateAndCopy(quote);
            // The first call drops the "|True" part and keeps "A1"; the second finds no such part
            // and clears the field.
            Assert.Equal("A1", quote.ExtraFields[3]);

            SolvaNor.HandleExtraField4OnAlternateAndCopy(quote);
            Assert.Equal(string.Empty, quote.ExtraFields[3]);
        }

        [Fact]
        public void OriginalSubmissionTimeIsKeptUntilCleared()
        {
            clsQuotation quote = new clsQuotation();
            SolvaNor.UpdateOriginalSubmissionTime(quote);
            // The time is stored in the invariant "G" form, which drops fractions of a second, so
            // the test compares against the parsed text and not against DateTime.Now.
            DateTime stored = DateTime.ParseExact(quote.ExtraFields[9], "G", CultureInfo.InvariantCulture);

            Assert.Equal(stored, SolvaNor.GetQuoteOriginalSubmissionTime(quote));

            SolvaNor.ClearOriginalSubmissionTime(quote);
            // After clearing, the getter still returns a time, one no earlier than the stored one.
            Assert.True(SolvaNor.GetQuoteOriginalSubmissionTime(quote) >= stored);
        }

        [Fact]
        public void CustomControlXmlReplacesOnlyAnExistingNode()
        {
            // CreateQuoteHeaderShell gives a header that already has a customcontrol node, the
            // case in which UpdateCustomQuoteHeaderXML puts the given XML inside it.
            clsQuotation quote = new clsQuotation { QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = SolvaNor.CreateQuoteHeaderShell() } };

            SolvaNor.UpdateCustomQuoteHeaderXML(quote, "<CustomQuoteHeader><ERPNumber>77</ERPNumber></CustomQuoteHeader>");
            Assert.Contains("<customcontrol><CustomQuoteHeader><ERPNumber>77</ERPNumber></CustomQuoteHeader></customcontrol>", quote.QuoteHeader.QuoteHeaderXML);

            SolvaNor.ClearCustomQuoteHeaderERP(quote);
            // Clearing the ERP number empties the ERPNumber element and leaves it in place.
            Assert.Contains("<ERPNumber></ERPNumber>", quote.QuoteHeader.QuoteHeaderXML);
        }

        [Fact]
        public void AQuantityConditionReachedAcrossTheQuoteMarksTheLinesThatNameIt()
        {
            string folder = Path.Combine(Path.GetTempPath(), "solvanor" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            // The configuration file gets one quantity rule: the value "Impact" with a quantity of
            // 10.
            File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName),
                "<config><CustomXML><QuantityBasedReview><C><Value>Impact</Value><Quantity>10</Quantity></C></QuantityBasedReview></CustomXML></config>");
            clsApplicationObject appObject = new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(folder) };
            // The folder is deleted right after the configuration is built and the checks below
            // still see the rule, so it is read when the object is made.
            Directory.Delete(folder, true);
            clsLineItem impact = Line("ReviewQuantityConditions", "Impact glass");
            clsLineItem second = Line("ReviewQuantityConditions", "impact");
            clsLineItem plain = Line();
            // Worked example: "Impact glass" and "impact" both contain the value regardless of
            // case, so 6 + 4 = 10 reaches the rule; the plain line's 20 does not count because it
            // names no condition.
            impact.Quantity = 6;
            second.Quantity = 4;
            plain.Quantity = 20;
            clsQuotation quote = Quote(impact, second, plain);
            SolvaNor.ResetLIMExtraFieldsOnQuote(quote);
            string triggers = null;

            Assert.True(SolvaNor.IsLineItemMatchSuperServiceWorkflow(quote, appObject, impact));
            Assert.False(SolvaNor.IsLineItemMatchSuperServiceWorkflow(quote, appObject, plain));
            Assert.True(SolvaNor.IsMatchSuperServiceWorkflow(quote, appObject, ref triggers));
            Assert.Equal("ReviewQuantitiy", triggers);

            // Lowering the second line to 3 makes the total 9, under 10, so the first line is no
            // longer marked.
            second.Quantity = 3;
            Assert.False(SolvaNor.IsLineItemMatchSuperServiceWorkflow(quote, appObject, impact));
        }

        /// <summary>The server database: the user's licences and each client's.</summary>
        private class Server : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            /// <summary>
            /// Licence IDs returned for any user; a test adds 0 to it later.
            /// </summary>
            public readonly List<int> UserLicenses = new List<int> { 3, 4 };
            /// <summary>
            /// Client ID to licence ID; GetAllClientsForUser lists exactly these keys, and the
            /// indexer throws for an ID not added.
            /// </summary>
            public readonly Dictionary<Guid, int> ClientLicenses = new Dictionary<Guid, int>();
            public override List<int> GetLicenseIDsForUser(Guid userID, string applicationName) { return UserLicenses; }
            public override int GetLicenseIDForClient(Guid clientID, string applicationName) { return ClientLicenses[clientID]; }
            public override NameGUIDList GetAllClientsForUser(Guid UserID, bool bManufacturer)
            {
                NameGUIDList clients = new NameGUIDList();
                clients.AddRange(ClientLicenses.Keys.Select(id => new NameGUID { ID = id }));
                return clients;
            }
        }

        [Fact]
        public void AUsersClientsAreNarrowedToThoseUnderOneOfTheUsersLicences()
        {
            Server server = new Server();
            Guid licensed = Guid.NewGuid();
            // One client is under licence 3, which the user holds, the other under 9, which the
            // user does not.
            server.ClientLicenses[licensed] = 3;
            server.ClientLicenses[Guid.NewGuid()] = 9;
            clsApplicationObject appObject = new clsApplicationObject { RemoteDataAccessSQL = server };

            // Only the client whose licence is among the user's comes back; the Server class
            // ignores the user ID and "Quotes".
            Assert.Equal(new[] { licensed }, SolvaNor.GetLicensedClientsForUser(appObject, Guid.NewGuid(), false, "Quotes").Cast<NameGUID>().Select(client => client.ID));

            // A user licensed for client 0 (the factory's) is not narrowed: the list stays empty.
            server.UserLicenses.Add(0);
            Assert.Empty(SolvaNor.GetLicensedClientsForUser(appObject, Guid.NewGuid(), false, "Quotes"));
        }
    }
}
