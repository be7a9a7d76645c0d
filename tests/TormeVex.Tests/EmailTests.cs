/*
 * Runs clsEmail.EmailMessage against a minimal mail server on a loopback socket and checks which
 * commands reach it. Send starts the server on a thread, points the options at its port and sends.
 * It then waits for the thread and stops the listener, and the recorded command lines are what the
 * tests assert on.
 */
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using TormeVex.Email;
using Xunit;

namespace TormeVex.Tests
{
    public class EmailTests
    {
        /// <summary>A mail server on this machine that offers no TLS and records each command line it gets.</summary>
        private static List<string> Send(EmailOptions options, out bool sent, out string error)
        {
            var commands = new List<string>();
            // Port 0 lets the system pick a free port, which is read back from LocalEndpoint
            // before sending.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var server = new Thread(() =>
            {
                try
                {
                    using (TcpClient client = listener.AcceptTcpClient())
                    using (var reader = new StreamReader(client.GetStream()))
                    using (var writer = new StreamWriter(client.GetStream()) { AutoFlush = true, NewLine = "\r\n" })
                    {
                        // Every command except QUIT gets "250 ok" and nothing advertises
                        // encryption, so a client that insists on TLS has to give up.
                        writer.WriteLine("220 ready");
                        string line;
                        while ((line = reader.ReadLine()) != null)
                        {
                            commands.Add(line);
                            if (line == "DATA")
                            {
                                writer.WriteLine("354 go on");
                                // Message lines up to the lone dot are read and discarded, so
                                // commands holds only the protocol commands.
                                while ((line = reader.ReadLine()) != null && line != ".") { }
                            }
                            writer.WriteLine(line == "QUIT" ? "221 bye" : "250 ok");
                            if (line == "QUIT")
                                break;
                        }
                    }
                }
                catch (IOException)
                {
                    // The client hung up.
                }
            });
            server.Start();
            options.EmailServer = IPAddress.Loopback.ToString();
            options.PortNumber = ((IPEndPoint)listener.LocalEndpoint).Port;
            options.TimeOut = 10000;
            error = null;
            sent = clsEmail.EmailMessage(options, ref error);
            // The join has a timeout so that a client which never sends QUIT cannot hang the test,
            // and the listener is stopped afterwards either way.
            server.Join(10000);
            listener.Stop();
            return commands;
        }

        [Fact]
        public void EmailMessage_SendsPlainlyAndRefusesASslSendTheServerCannotEncrypt()
        {
            bool sent;
            string error;
            List<string> commands = Send(new EmailOptions { From = "quotes@dealer.example", To = "buyer@shop.example", Subject = "Quote", Message = "Attached." }, out sent, out error);
            Assert.True(sent, error);
            Assert.Contains("DATA", commands);

            // Asked for SSL without a user name and password, it still asks for encryption and sends nothing in the clear.
            commands = Send(new EmailOptions { From = "quotes@dealer.example", To = "buyer@shop.example", Subject = "Quote", Message = "Attached.", UseSsl = true }, out sent, out error);
            // When the send is refused, the reason comes back through the ref error parameter.
            Assert.False(sent);
            Assert.NotEmpty(error);
            Assert.DoesNotContain("DATA", commands);
        }
    }
}
