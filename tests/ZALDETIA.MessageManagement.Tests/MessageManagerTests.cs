/*
 * Tests how MessageManager reads a server reply: a ZALDETIAMessages root holding ZALDETIAMessage
 * elements, each with a messagedata child whose status is "pass" or "fail". AcquireObject finds a
 * message of a given type and returns its inner XML, its info and the culture named on the
 * message. CheckMessageStatus reports the status of the first message that has messagedata, and
 * CreateFriendlyString returns its message attribute. IsPending looks for a status child valued
 * "pending". The tests cover skipped, failed and unparseable replies.
 */
using System;
using System.Globalization;
using System.Xml;
using Xunit;

namespace ZALDETIA.MessageManagement.Tests
{
    public class MessageManagerTests
    {
        /// <summary>
        /// Wraps the given message elements in the reply's root.
        /// </summary>
        private static string Reply(params string[] messages)
        {
            return "<ZALDETIAMessages>" + string.Concat(messages) + "</ZALDETIAMessages>";
        }

        [Fact]
        public void AcquireObject_PassedMessageOfTheType_ReturnsItsObjectInfoAndCulture()
        {
            string obj = null;
            IFormatProvider format;
            // The "Other" message is passed over; the Quote message gives its inner XML, its info
            // and a CultureInfo built from its CultureInfo attribute.
            var rtn = MessageManager.AcquireObject(
                Reply("<ZALDETIAMessage type=\"Other\"><messagedata status=\"pass\"><Other /></messagedata></ZALDETIAMessage>",
                      "<ZALDETIAMessage type=\"Quote\" CultureInfo=\"de-DE\"><messagedata status=\"pass\" info=\"done\"><Quote id=\"7\" /></messagedata></ZALDETIAMessage>"),
                "Quote", ref obj, out format);

            Assert.True(rtn.fReturn);
            Assert.True(rtn.fHasValidXML);
            // A passing message doesn't ask to be displayed.
            Assert.False(rtn.fDisplayMessage);
            Assert.Equal("<Quote id=\"7\" />", obj);
            Assert.Equal("done", rtn.sAdditionalInfo);
            Assert.Equal("de-DE", ((CultureInfo)format).Name);
        }

        [Fact]
        public void AcquireObject_FailedStatus_AsksToDisplayTheInfoInTheInvariantCulture()
        {
            string obj = "unchanged";
            IFormatProvider format;
            // A failed status gives fReturn false with fDisplayMessage true and the info text; obj
            // keeps the value passed in and the format is InvariantCulture.
            var rtn = MessageManager.AcquireObject(
                Reply("<ZALDETIAMessage type=\"Quote\"><messagedata status=\"fail\" info=\"Object not found.\"><Quote /></messagedata></ZALDETIAMessage>"),
                "Quote", ref obj, out format);

            Assert.False(rtn.fReturn);
            Assert.True(rtn.fDisplayMessage);
            Assert.Equal("Object not found.", rtn.sAdditionalInfo);
            Assert.Equal("unchanged", obj);
            Assert.Same(CultureInfo.InvariantCulture, format);
        }

        [Fact]
        public void AcquireObject_NoMessageOfTheTypeOrBadXml_ReportsNoMessage()
        {
            string obj = null;
            IFormatProvider format;
            // No Quote message: the XML is still valid, the info is "No message found.", the
            // format is null and obj stays untouched.
            var none = MessageManager.AcquireObject(
                Reply("<ZALDETIAMessage type=\"Other\"><messagedata status=\"pass\" /></ZALDETIAMessage>"), "Quote", ref obj, out format);
            Assert.False(none.fReturn);
            Assert.True(none.fHasValidXML);
            Assert.Equal("No message found.", none.sAdditionalInfo);
            Assert.Null(format);
            Assert.Null(obj);

            // An unclosed root fails to parse, so fHasValidXML is false; this overload has no
            // format out parameter.
            var bad = MessageManager.AcquireObject("<ZALDETIAMessages>", "Quote", ref obj);
            Assert.False(bad.fReturn);
            Assert.False(bad.fHasValidXML);
        }

        [Fact]
        public void CheckMessageStatus_ReadsOnlyTheFirstMessageData()
        {
            // On a pass, sAdditionalInfo holds the messagedata's inner XML "<Saved />", as no info
            // attribute is given.
            var pass = MessageManager.CheckMessageStatus(
                Reply("<ZALDETIAMessage><messagedata status=\"pass\"><Saved /></messagedata></ZALDETIAMessage>"));
            Assert.True(pass.fReturn);
            Assert.Equal("<Saved />", pass.sAdditionalInfo);

            // The first message fails, so the result is false with its info "Server busy" and the
            // passing second message doesn't change it.
            var fail = MessageManager.CheckMessageStatus(
                Reply("<ZALDETIAMessage><messagedata status=\"fail\" info=\"Server busy\" /></ZALDETIAMessage>",
                      "<ZALDETIAMessage><messagedata status=\"pass\" /></ZALDETIAMessage>"));
            Assert.False(fail.fReturn);
            Assert.Equal("Server busy", fail.sAdditionalInfo);

            // Text that isn't XML gives the same "No message found." as a reply with no match, but
            // with fHasValidXML false.
            var bad = MessageManager.CheckMessageStatus("not xml");
            Assert.False(bad.fReturn);
            Assert.False(bad.fHasValidXML);
            Assert.Equal("No message found.", bad.sAdditionalInfo);
        }

        [Fact]
        public void EmptyOrFailedMessages_AreSkippedForTheLaterMessages()
        {
            string obj = null;
            // The first message has no messagedata and the second fails; AcquireObject passes over
            // both and returns the third's XML, unlike CheckMessageStatus, which stops at a
            // failure.
            var rtn = MessageManager.AcquireObject(
                Reply("<ZALDETIAMessage type=\"Quote\" />",
                      "<ZALDETIAMessage type=\"Quote\"><messagedata status=\"fail\" info=\"Busy\" /></ZALDETIAMessage>",
                      "<ZALDETIAMessage type=\"Quote\"><messagedata status=\"pass\"><Quote /></messagedata></ZALDETIAMessage>"),
                "Quote", ref obj);
            Assert.True(rtn.fReturn);
            Assert.Equal("<Quote />", obj);

            string second = "<ZALDETIAMessage><messagedata status=\"pass\" message=\"Saved.\"><Saved /></messagedata></ZALDETIAMessage>";
            // A message without messagedata is skipped, so the second one decides: its pass for
            // CheckMessageStatus, and its message attribute "Saved." for CreateFriendlyString,
            // which ignores a message holding only text.
            Assert.True(MessageManager.CheckMessageStatus(Reply("<ZALDETIAMessage />", second)).fReturn);
            Assert.Equal("Saved.", MessageManager.CreateFriendlyString(Reply("<ZALDETIAMessage>text</ZALDETIAMessage>", second)));
        }

        [Fact]
        public void IsPending_TrueOnlyForAPendingStatusChild()
        {
            // A status child valued "pending" counts even after a "done" one, a state element
            // doesn't count, and an unclosed element throws XmlException instead of returning
            // false.
            Assert.True(MessageManager.IsPending("<Quote><status value=\"done\" /><status value=\"pending\" /></Quote>"));
            Assert.False(MessageManager.IsPending("<Quote><state value=\"pending\" /><status value=\"done\" /></Quote>"));
            Assert.Throws<XmlException>(() => MessageManager.IsPending("<Quote>"));
        }

        [Fact]
        public void CreateFriendlyString_ReturnsTheFirstMessageAttribute()
        {
            Assert.Equal("Quote saved.", MessageManager.CreateFriendlyString(
                Reply("<ZALDETIAMessage><messagedata status=\"pass\" message=\"Quote saved.\" /></ZALDETIAMessage>")));
            // With no message attribute the result is an empty string, not null.
            Assert.Equal("", MessageManager.CreateFriendlyString(
                Reply("<ZALDETIAMessage><messagedata status=\"pass\" /></ZALDETIAMessage>")));
        }
    }
}
