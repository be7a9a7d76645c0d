/*
 * Round-trips web-common data objects through their XML and binary forms and checks what each form
 * leaves out or refuses. The culture list omits false parent flags and null parent IDs from XML.
 * Its binary form starts with a version byte that loading checks, and each culture has its own.
 * The user-record tests cover binary and XML paths for many field kinds. The search input keeps an
 * XML fragment as text, and the quote-download messages drop sub-second precision and accept null
 * input.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using WeltaRia.WebCommon;
using Xunit;

namespace WeltaRia.WebCommon.Tests
{
    public class SerializationTests
    {
        [Fact]
        public void CultureList_XmlLeavesOutFalseParentAndNullParentId_AndReadsBack()
        {
            FENMEROCultureList list = new FENMEROCultureList();
            list.Add(new FENMEROCulture(1033, false, null));
            list.Add(new FENMEROCulture(3084, true, 4105));

            string xml = list.GetSerialization();
            // Only the first culture, whose flag is false and parent ID null, is checked for the
            // missing attributes.
            string first = list[0].GetSerialization();
            Assert.DoesNotContain("IsParent", first);
            Assert.DoesNotContain("ParentId", first);

            FENMEROCultureList back = new FENMEROCultureList();
            // Missing attributes load back as false and null, so omitting them loses nothing.
            back.LoadSerialization(xml);
            Assert.Equal(2, back.Count);
            Assert.Equal(1033, back[0].LCID);
            Assert.False(back[0].IsParent);
            Assert.Null(back[0].ParentId);
            Assert.True(back[1].IsParent);
            Assert.Equal(4105, back[1].ParentId);
        }

        [Fact]
        public void CultureList_BinaryRoundTripsEachChildInOneStream_AndRejectsAnotherVersion()
        {
            FENMEROCultureList list = new FENMEROCultureList();
            list.Add(new FENMEROCulture(1033, false, null));
            list.Add(new FENMEROCulture(3084, true, 4105));

            // One byte array holds the whole list with each culture inside it, and loading
            // restores both in order.
            byte[] data = list.GetBinarySerialization();
            FENMEROCultureList back = new FENMEROCultureList();
            back.LoadBinarySerialization(data);

            Assert.Equal(2, back.Count);
            Assert.Null(back[0].ParentId);
            Assert.Equal(3084, back[1].LCID);
            Assert.True(back[1].IsParent);
            Assert.Equal(4105, back[1].ParentId);

            // Byte 0 holds the list's format version; any other value must throw exactly
            // Exception, because Assert.Throws does not accept subclasses.
            data[0] = 2; // the list's version
            Assert.Throws<Exception>(() => new FENMEROCultureList().LoadBinarySerialization(data));
            // A culture serialized on its own also starts with its own version byte, which is
            // checked the same way.
            byte[] one = list[1].GetBinarySerialization();
            one[0] = 9; // the culture's version
            Assert.Throws<Exception>(() => new FENMEROCulture().LoadBinarySerialization(one));
        }

        [Fact]
        public void UserDataMgt_BinaryRoundTripKeepsEveryKindOfField()
        {
            UserDataMgt user = new UserDataMgt();
            user.UserID = Guid.NewGuid();
            user.UserName = "jdoe";
            // Null strings, an empty GUID, a null list, a float, a time, byte arrays and int and
            // GUID lists are all set, so each kind of field is covered.
            user.Address1 = null;
            user.ClientDefaultID = Guid.Empty;
            user.GroupID = Guid.NewGuid();
            user.LastUpdate = new DateTime(2015, 3, 4, 5, 6, 7);
            user.MaxMarkupPct = 12.5f;
            user.SalesRepIDs = new List<Guid> { Guid.NewGuid(), Guid.NewGuid() };
            user.BrandIDs = new List<int> { 3, 7 };
            user.SupportedUsers = null;
            user.RemoteServerID = 300;
            user.TwoStep = true;
            user.CellPhoneNumber = "555";
            user.AutoAddNewBrands = true;
            user.HashedPassword = new byte[] { 1, 2, 3 };
            user.Salt = new byte[] { 9, 8 };

            UserDataMgt back = new UserDataMgt();
            back.LoadBinarySerialization(user.GetBinarySerialization());

            Assert.Equal(user.UserID, back.UserID);
            Assert.Equal("jdoe", back.UserName);
            Assert.Null(back.Address1);
            Assert.Equal(Guid.Empty, back.ClientDefaultID);
            Assert.Equal(user.GroupID, back.GroupID);
            Assert.Equal(user.LastUpdate, back.LastUpdate);
            Assert.Equal(12.5f, back.MaxMarkupPct);
            Assert.Equal(user.SalesRepIDs, back.SalesRepIDs);
            Assert.Equal(new List<int> { 3, 7 }, back.BrandIDs);
            Assert.Null(back.SupportedUsers);
            Assert.Equal(300, back.RemoteServerID);
            Assert.True(back.TwoStep);
            Assert.Equal("555", back.CellPhoneNumber);
            // ManufacturerRestrictedClients was never set, so its default false must survive the
            // round trip.
            Assert.False(back.ManufacturerRestrictedClients);
            Assert.True(back.AutoAddNewBrands);
            Assert.Equal(new byte[] { 1, 2, 3 }, back.HashedPassword);
            Assert.Equal(new byte[] { 9, 8 }, back.Salt);
        }

        [Fact]
        public void UserDataMgt_XmlWritesTheChangedFieldsOfEachUserAndReadsThemBack()
        {
            UserDataMgtList users = new UserDataMgtList();
            UserDataMgt a = new UserDataMgt();
            a.UserID = Guid.NewGuid();
            a.UserName = "alice";
            a.SuperUser = true;
            a.LastServerLogin = new DateTime(2014, 2, 1);
            users.Add(a);
            users.Add(new UserDataMgt());

            // Both GetSerialization and LoadSerialization work on a whole list, called through a
            // spare instance.
            string xml = new UserDataMgt().GetSerialization(users);
            // A field that was never set writes no element; the email tag is the one checked here.
            Assert.DoesNotContain("<email", xml);

            UserDataMgtList back = new UserDataMgt().LoadSerialization(xml);
            Assert.Equal(2, back.Count);
            Assert.Equal(a.UserID, back[0].UserID);
            Assert.Equal("alice", back[0].UserName);
            Assert.True(back[0].SuperUser);
            Assert.Equal(new DateTime(2014, 2, 1), back[0].LastServerLogin);
            // The second user was never filled in; its name reads back as an empty string rather
            // than null, and its flag as false.
            Assert.Equal("", back[1].UserName);
            Assert.False(back[1].SuperUser);
        }

        [Fact]
        public void AdvancedSearchInput_KeepsTheFieldCollectionAsXml()
        {
            Guid user = Guid.NewGuid();
            // The field collection is XML carried as a string with an escaped ampersand, and it
            // must come back unchanged, escape included.
            DoAdvancedSearchInput input = new DoAdvancedSearchInput("<Fields><F Name=\"a&amp;b\" /></Fields>", user, true, (QuoteSearchContext)2);

            DoAdvancedSearchInput back = new DoAdvancedSearchInput(input.GetSerialization());
            Assert.Equal("<Fields><F Name=\"a&amp;b\" /></Fields>", back.SerializedFieldCollection);
            Assert.Equal(user, back.UserID);
            Assert.True(back.SearchArchive);
            Assert.Equal((QuoteSearchContext)2, back.SearchContext);

            // A whitespace-only string loads as a null field collection rather than throwing.
            Assert.Null(new DoAdvancedSearchInput("  ").SerializedFieldCollection);
        }

        [Fact]
        public void QuotesToDownload_InputsKeepSecondsAndOutputsKeepIds()
        {
            LoadTouchQuoteForWindowsQuotesToDownloadInputs input = new LoadTouchQuoteForWindowsQuotesToDownloadInputs();
            input.UserID = Guid.NewGuid();
            Guid quote = Guid.NewGuid();
            // The known quote's time includes milliseconds on purpose.
            input.KnownQuotes.Add(Tuple.Create(quote, new DateTime(2016, 1, 2, 3, 4, 5, 678)));

            LoadTouchQuoteForWindowsQuotesToDownloadInputs back = new LoadTouchQuoteForWindowsQuotesToDownloadInputs(input.GetSerialization());
            Assert.Equal(input.UserID, back.UserID);
            Assert.Equal(quote, back.KnownQuotes[0].Item1);
            // The milliseconds are gone after the round trip, so only whole seconds are kept.
            Assert.Equal(new DateTime(2016, 1, 2, 3, 4, 5), back.KnownQuotes[0].Item2);

            LoadTouchQuoteForWindowsQuotesToDownloadOutputs output = new LoadTouchQuoteForWindowsQuotesToDownloadOutputs();
            output.QuoteIDs.Add(quote);
            // An empty GUID stays in the list as its own entry, and the order of the IDs is kept.
            output.QuoteIDs.Add(Guid.Empty);
            Assert.Equal(output.QuoteIDs, new LoadTouchQuoteForWindowsQuotesToDownloadOutputs(output.GetSerialization()).QuoteIDs);
            // A null serialization gives an empty ID list, not a null one.
            Assert.Empty(new LoadTouchQuoteForWindowsQuotesToDownloadOutputs(null).QuoteIDs);
        }
    }
}
