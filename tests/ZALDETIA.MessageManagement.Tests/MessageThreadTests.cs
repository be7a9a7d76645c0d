/*
 * Runs MessageThread against a local HTTP listener that answers the quote service's
 * GetCurrentMessage SOAP call, then checks what the thread sent and raised. Run hooks a handler to
 * the static RecieveMessage event, starts the thread and waits for the first request. It then
 * stops the thread and unhooks the handler. A ReturnCodesComplete answer raises the message text
 * once; another code raises nothing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace ZALDETIA.MessageManagement.Tests
{
    public class MessageThreadTests
    {
        /// <summary>
        /// Starts a local stand-in for the quote web service that records each request body and
        /// answers GetCurrentMessage with the given return code and message; the configuration
        /// beside the client's assemblies points RemoteServer1 + QuoteService at it.
        /// </summary>
        private static RemoteDataAccess.RemoteDataAccess StartServer(List<string> requests, string returnCode, string message, out HttpListener listener)
        {
            // The message is XML-escaped so its angle brackets travel as text inside the message
            // element, and "<ZALDETIAMessages />" reaches the handler unchanged.
            int port = SoapService.Start(requests, "<GetCurrentMessageResponse xmlns=\"http://tempuri.org/\"><GetCurrentMessageResult>" + returnCode
                + "</GetCurrentMessageResult><message>" + System.Security.SecurityElement.Escape(message) + "</message></GetCurrentMessageResponse>", out listener);

            // The file exists only while RemoteDataAccess is being constructed, since the finally
            // block deletes it right after.
            string config = Path.Combine(Path.GetDirectoryName(typeof(clsApplicationConfiguration).Assembly.Location), clsApplicationConfiguration.IPConfigFileName);
            File.WriteAllText(config, "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
            try
            {
                return new RemoteDataAccess.RemoteDataAccess(new clsApplicationConfiguration(), new clsUser());
            }
            finally
            {
                File.Delete(config);
            }
        }

        private static List<string> Run(string returnCode, string message, List<string> received)
        {
            List<string> requests = new List<string>();
            HttpListener listener;
            RemoteDataAccess.RemoteDataAccess rda = StartServer(requests, returnCode, message, out listener);
            Guid user = Guid.NewGuid(), machine = Guid.NewGuid();
            // The list is locked because the event may be raised on the message thread instead of
            // the test thread.
            MessageThread.OnRecieveMessageHandler handler = m => { lock (received) received.Add(m); };
            MessageThread.RecieveMessage += handler;
            MessageThread thread = new MessageThread(rda, user, machine);
            try
            {
                thread.Start();
                // Polls up to 100 times at 50 ms, about five seconds, for the first request,
                // locking the list the listener adds to.
                for (int i = 0; i < 100; i++)
                {
                    lock (requests) if (requests.Count > 0) break;
                    Thread.Sleep(50);
                }
                // If no request came in time, requests[0] below throws.
                thread.Stop();
            }
            finally
            {
                // Unhooked in finally because the event is static, and a handler left on it would
                // collect messages raised in later tests.
                MessageThread.RecieveMessage -= handler;
                listener.Close();
            }
            // The SOAP request carries the machine and user IDs passed to the MessageThread
            // constructor.
            Assert.Contains("<machineID>" + machine + "</machineID>", requests[0]);
            Assert.Contains("<userID>" + user + "</userID>", requests[0]);
            return requests;
        }

        [Fact]
        public void Start_AsksTheServerForThisMachinesMessage_AndRaisesItWhenComplete()
        {
            List<string> received = new List<string>();
            Run("ReturnCodesComplete", "<ZALDETIAMessages />", received);
            Assert.Equal(new[] { "<ZALDETIAMessages />" }, received);
        }

        [Fact]
        public void Start_ServerAnswersAnotherCode_RaisesNothing()
        {
            List<string> received = new List<string>();
            // "Success" is not the completion code, so the message "ignored" is never raised.
            Run("Success", "ignored", received);
            Assert.Empty(received);
        }
    }
}
