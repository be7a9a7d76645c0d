using System;
using System.Globalization;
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
            clsQuotation quote = new clsQuotation { QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader /></QuoteHeaderData></QuoteHeaderXML>" }, Notes = "<notes />" };
            clsLineItemMaster master = new clsLineItemMaster();
            master.LineItems.AddRange(lines);
            quote.AddLineItemMaster(master);
            return quote;
        }

        [Fact]
        public void ExtraDataSetsTheDelayReviewAndDeferredLineFlags()
        {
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
            clsLineItem line = Line("reviewrequired", "1");
            line.OverrideDealerPrice = true;
            line.Warranties.Add(new LineItemWarranty());
            clsQuotation quote = Quote(line);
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
            quote.ExtraFields[3] = "A1|True";

            SolvaNor.HandleExtraField4OnAlternateAndCopy(quote);
            Assert.Equal("A1", quote.ExtraFields[3]);

            SolvaNor.HandleExtraField4OnAlternateAndCopy(quote);
            Assert.Equal(string.Empty, quote.ExtraFields[3]);
        }

        [Fact]
        public void OriginalSubmissionTimeIsKeptUntilCleared()
        {
            clsQuotation quote = new clsQuotation();
            SolvaNor.UpdateOriginalSubmissionTime(quote);
            DateTime stored = DateTime.ParseExact(quote.ExtraFields[9], "G", CultureInfo.InvariantCulture);

            Assert.Equal(stored, SolvaNor.GetQuoteOriginalSubmissionTime(quote));

            SolvaNor.ClearOriginalSubmissionTime(quote);
            Assert.True(SolvaNor.GetQuoteOriginalSubmissionTime(quote) >= stored);
        }

        [Fact]
        public void CustomControlXmlReplacesOnlyAnExistingNode()
        {
            clsQuotation quote = new clsQuotation { QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = SolvaNor.CreateQuoteHeaderShell() } };

            SolvaNor.UpdateCustomQuoteHeaderXML(quote, "<CustomQuoteHeader><ERPNumber>77</ERPNumber></CustomQuoteHeader>");
            Assert.Contains("<customcontrol><CustomQuoteHeader><ERPNumber>77</ERPNumber></CustomQuoteHeader></customcontrol>", quote.QuoteHeader.QuoteHeaderXML);

            SolvaNor.ClearCustomQuoteHeaderERP(quote);
            Assert.Contains("<ERPNumber></ERPNumber>", quote.QuoteHeader.QuoteHeaderXML);
        }
    }
}
