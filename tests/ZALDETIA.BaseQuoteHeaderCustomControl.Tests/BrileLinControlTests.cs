/*
 * Drives BrileLinControl as the quote screen does. HeaderApp supplies an application object over a
 * per-test LocalDatabase, a Points subclass records the header-change hook, and the quote goes in
 * last. Each test calls UpdateQuoteHeader with a custom-header XML, then finds child controls by
 * name and invokes their protected On... methods by reflection to act as the user. The checks read
 * the controls, the XML the control writes back, the quote's own header data and the recorded hook
 * parameter.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IASIQuoteHeader;
using ZALDETIA.LocalDataAccess.Tests;

namespace ZALDETIA.BaseQuoteHeaderCustomControl.Tests
{
    public class BrileLinControlTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own database, which
        /// Dispose releases afterwards.
        /// </summary>
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        /// <summary>GarvaFen's programming points, as the client loads them, noting the header hook they hear.</summary>
        private class Points : GarvaFen.ProgrammingPoints
        {
            /// <summary>
            /// Stays null until the hook runs, and then holds the parameter of the latest call.
            /// </summary>
            public AfterQuoteHeaderFieldValueChangeParam Heard;

            public override bool AfterQuoteHeaderFieldValueChange(AfterQuoteHeaderFieldValueChangeParam oParam)
            {
                Heard = oParam;
                // Calling the base lets the base class's handling run and returns its result, so
                // recording the call does not change what the control gets back.
                return base.AfterQuoteHeaderFieldValueChange(oParam);
            }
        }

        /// <summary>The control as its base takes it: the app object, the programming points, then the quote.</summary>
        private static BrileLinControl Header(clsApplicationObject app, AProgrammingPoints points, clsQuotation quote)
        {
            return new BrileLinControl { appObject = app, ProgrammingPoints = points, Quote = quote };
        }

        private static T Field<T>(Control header, string name) where T : Control
        {
            // Searches every nested level, and Single fails the test when the name matches no
            // control or more than one.
            return (T)header.Controls.Find(name, true).Single();
        }

        private static void Raise(Control control, string method)
        {
            // Looks up the protected, possibly inherited, event-raising method by name and calls
            // it with empty arguments, so the handlers the header attached run as if the user had
            // acted. An exception thrown in a handler surfaces wrapped in
            // TargetInvocationException.
            control.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { EventArgs.Empty });
        }

        [Fact]
        public void UpdateQuoteHeaderFillsTheFieldsFromTheQuotesXMLAndItsClientAndWritesThemBack()
        {
            Guid clientID = Guid.NewGuid();
            // The client's ExtraField6 is the only source of the service team: the header XML
            // below carries none, yet both the field and the written XML show it.
            db.Execute("INSERT INTO Clients (ClientID, ExtraField6) VALUES (?, 'Team A')", clientID);
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ClientID = clientID, Status = QuoteStatus.Open };
            // An empty rights string leaves the user with no security rights.
            BrileLinControl header = Header(HeaderApp.Create(db, ""), new Points(), quote);

            header.UpdateQuoteHeader(new BaseQuoteHeaderCustomControlParams("<CustomQuoteHeader><JobSiteDelivery>Yes</JobSiteDelivery><Packaging>Pallet</Packaging>" +
                "<TakenBy>Bob</TakenBy><OrderedBy>Carl</OrderedBy><ERPNumber>E-1</ERPNumber><LockoutStatus>Hold</LockoutStatus></CustomQuoteHeader>"));

            Assert.Equal("Yes", Field<ComboBox>(header, "cboJobSiteDelivery").SelectedItem);
            Assert.Equal("Pallet", Field<ComboBox>(header, "cboPackaging").SelectedItem);
            // The label text is the Packaging Name from HeaderApp.CustomXML.
            Assert.Equal("Crating:", Field<Label>(header, "lblPackaging").Text);
            // Bob is offered only to users holding his option's right: this user gets the empty first item.
            Assert.Equal("", Field<ComboBox>(header, "cboTakenBy").SelectedItem);
            Assert.Equal("Hold", Field<ComboBox>(header, "cbxLockOut").SelectedItem);
            Assert.Equal("Carl", Field<TextBox>(header, "txtOrderedBy").Text);
            // The configuration has no OrderedBy entry, and the field is still editable.
            Assert.True(Field<TextBox>(header, "txtOrderedBy").Enabled);
            // The ERP number stays read-only whatever the configuration says.
            Assert.Equal("E-1", Field<TextBox>(header, "txtERPNumber").Text);
            Assert.False(Field<TextBox>(header, "txtERPNumber").Enabled);
            Assert.Equal("Team A", Field<TextBox>(header, "tbServiceTeam").Text);

            // QuoteHeaderXML is the control's output: the chosen values plus the service team read
            // from the client.
            XElement written = XElement.Parse(header.QuoteHeaderXML);
            Assert.Equal("Pallet", (string)written.Element("Packaging"));
            Assert.Equal("Hold", (string)written.Element("LockoutStatus"));
            Assert.Equal("Team A", (string)written.Element("ServiceTeam"));
        }

        [Fact]
        public void ChoosingAnotherLockoutOptionStoresItInTheQuoteAndRaisesTheProgrammingPointsHook()
        {
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Open };
            // The quote already stores Released at the nested customcontrol path that the control
            // updates.
            quote.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><customcontrol><CustomQuoteHeader><LockoutStatus>Released</LockoutStatus>" +
                "</CustomQuoteHeader></customcontrol></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";
            // The deferred-release value starts equal to the stored lockout status, so any change
            // to it below can only come from the selection.
            quote.SetSpecialHeaderData("DeferredReleaseValue", "Released");
            Points points = new Points();
            BrileLinControl header = Header(HeaderApp.Create(db, ""), points, quote);
            header.UpdateQuoteHeader(new BaseQuoteHeaderCustomControlParams("<CustomQuoteHeader><LockoutStatus>Released</LockoutStatus></CustomQuoteHeader>"));
            ComboBox lockout = Field<ComboBox>(header, "cbxLockOut");

            // In WinForms, setting SelectedItem from code does not raise SelectionChangeCommitted,
            // so the next line invokes the handler directly to stand for a user's choice.
            lockout.SelectedItem = "Hold";
            Raise(lockout, "OnSelectionChangeCommitted");

            // Single checks that exactly one LockoutStatus element remains, and that it now holds
            // Hold.
            Assert.Equal("Hold", XElement.Parse(quote.QuoteHeader.QuoteHeaderXML).Descendants("LockoutStatus").Single().Value);
            Assert.Equal("Hold", quote.GetSpecialHeaderData("DeferredReleaseValue"));
            Assert.Same(lockout, points.Heard.FieldChanged);
            // The hook is told which control changed and is asked to refresh the lines.
            Assert.True(points.Heard.RefreshLines);
        }

        [Fact]
        public void TheShipDateRefusesAQuoteWhoseLeadTimeHasNotRun()
        {
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Open };
            clsLineItemMaster line = new clsLineItemMaster();
            // The only line is a window-and-door item with LeadTime -1, and for it the click below
            // must be refused.
            line.LineItems.Add(new clsLineItem { ConfiguratorType = ConfiguratorTypes.WindowAndDoor, LeadTime = -1 });
            quote.AddLineItemMaster(line);
            BrileLinControl header = Header(HeaderApp.Create(db, ""), new Points(), quote);
            header.UpdateQuoteHeader(new BaseQuoteHeaderCustomControlParams(""));

            // said holds the message-box text that MessageBoxCloser.Run returns for the click.
            string said = MessageBoxCloser.Run(() => Raise(Field<Control>(header, "dtSmtShipDate"), "OnClick"));

            Assert.Equal("Lead time needs to be run on this quote before the ship date can be selected.", said);
            // The refusal leaves the picker's value at DateTime.MinValue.
            Assert.Equal(DateTime.MinValue, Field<ZALDETIA.Controls.ZALDETIACalendarControl.DatePicker>(header, "dtSmtShipDate").Value);
        }
    }
}
