/*
 * Calls AlveVioWebService's operations directly in this process, with OperationContext.Current set
 * up as if a SOAP 1.1 request had arrived, optionally carrying the session ID header. The tests
 * check that a missing, unknown or expired session is refused, and that an open session gets past
 * that check to the server call. They also check that the delivery zone and delivery date
 * operations report failures through return codes and details rather than by throwing.
 */
using System;
using System.Reflection;
using System.ServiceModel;
using System.ServiceModel.Channels;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.WCF;

namespace FenveTor.Tests
{
    /// <summary>The web service's operations called in this process as a request carrying the client's session header reaches them.</summary>
    public class AlveVioWebServiceTests
    {
        /// <summary>
        /// The client channel exists only to give the OperationContext a channel. The message is
        /// set as its incoming message through a non-public property. In finally, the previous
        /// context is restored and the factory aborted, so one call's context does not carry into
        /// later code.
        /// </summary>
        private static T CallWithSession<T>(string sessionID, Func<IAlveVioWebService, T> call)
        {
            ChannelFactory<IAlveVioWebService> factory = new ChannelFactory<IAlveVioWebService>(new BasicHttpBinding(), new EndpointAddress("http://localhost/AlveVioWebService.svc"));
            OperationContext previous = OperationContext.Current;
            try
            {
                Message message = Message.CreateMessage(MessageVersion.Soap11, "GetClientPrepayStatus");
                // A null session ID sends the message without the header, which is the
                // missing-session case.
                if (sessionID != null)
                {
                    message.Headers.Add(MessageHeader.CreateHeader(ZALDETIAMessageHeaderWCF.SessionIDHeaderName, ZALDETIAMessageHeaderWCF.HeaderNamespace, sessionID));
                }
                OperationContext context = new OperationContext((IContextChannel)factory.CreateChannel());
                // Mono's WCF cannot host this service (it refuses the WebInvoke the class repeats from
                // the contract), so the request is handed in as Mono's dispatcher hands it.
                typeof(OperationContext).GetProperty("IncomingMessage", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(context, message);
                OperationContext.Current = context;
                return call(new AlveVioWebService());
            }
            finally
            {
                OperationContext.Current = previous;
                factory.Abort();
            }
        }

        [Fact]
        public void AnUnknownOrMissingSessionIsRefusedAndAnOpenOneReachesTheDatabase()
        {
            Func<IAlveVioWebService, GetClientPrepayStatusResponse> call = s => s.GetClientPrepayStatus(new GetClientPrepayStatusParameters(Guid.NewGuid()));
            Assert.Equal(ReturnCodes.InvalidSession, CallWithSession(Guid.NewGuid().ToString(), call).ServiceReturnCode);
            Assert.Equal(ReturnCodes.InvalidSession, CallWithSession(null, call).ServiceReturnCode);

            string session = Guid.NewGuid().ToString();
            // Opening the session for five minutes makes the same ID valid for the next call.
            CommonLibraryWCF.OpenSession(session, TimeSpan.FromMinutes(5));
            // Past the check, the operation works on the configured server, where none listens.
            Assert.Equal(ReturnCodes.ServerCouldNotProccessRequest, CallWithSession(session, call).ServiceReturnCode);

            // Reopening it with a zero lifetime expires it at once, so the next call is refused
            // again.
            CommonLibraryWCF.OpenSession(session, TimeSpan.Zero);
            Assert.Equal(ReturnCodes.InvalidSession, CallWithSession(session, call).ServiceReturnCode);
        }

        [Fact]
        public void DeliveryZonesAnswerTheServersFailureAndADeliveryDateNeedsAQuote()
        {
            AlveVioWebService service = new AlveVioWebService();

            // No database answers here, so the zone lookup comes back with the Exception code and
            // the SQL error named in the details.
            GetDeliveryZoneResponse zones = service.GetDeliveryZones(new GetDeliveryZoneInputParam { ClientIntegrationID = "C1" });
            Assert.Equal(ReturnCodes.Exception, zones.ServiceReturnCode);
            Assert.Contains("SqlException", zones.ReturnCodeDetails);

            // An empty quote ID gives QuoteNotFound with a fixed message.
            SetLastUpdateCheckResponse date = service.SetConfirmedDeliveryDate(new SetConfirmedDeliveryDateParameters { QuoteId = Guid.Empty, ConfirmedDeliveryDate = "2026-01-05" });
            Assert.Equal(ReturnCodes.QuoteNotFound, date.ServiceReturnCode);
            Assert.Equal("You must pass in valid quoteId.", date.ReturnCodeDetails);
        }
    }
}
