using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Xunit;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.Autoloader.Tests
{
    public class ProgramTests : IDisposable
    {
        private readonly string m_sRoot = Path.Combine(Path.GetTempPath(), "autoloader_" + Guid.NewGuid().ToString("N"));

        public ProgramTests()
        {
            Directory.CreateDirectory(m_sRoot);
        }

        public void Dispose()
        {
            Directory.Delete(m_sRoot, true);
        }

        private static int FreePort()
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        private void WriteConfig(int port)
        {
            File.WriteAllText(Path.Combine(m_sRoot, "autoloader.config"),
                "<autoloader><log LogFileName=\"autoloader.log\" />"
                + "<servers RemoteServer1=\"http://127.0.0.1:" + port + "\" AutoloaderService=\"/AutoloaderServices.asmx\""
                + " SecureService=\"/SecureServices.asmx\" AccessConnectionString=\"\" /></autoloader>");
        }

        private string Log()
        {
            return File.ReadAllText(Path.Combine(m_sRoot, "autoloader.log"));
        }

        [Fact]
        public void Run_WithoutConfigInItsFolder_ReturnsErrorOccurredAndLogsIt()
        {
            Assert.Equal((int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred, new Autoloader(m_sRoot, new[] { "jdoe", "secret", "BC", "1" }).Run());
            Assert.Contains("Cannot read the configuration", Log());
        }

        [Fact]
        public void Run_SignsInWithTheCommandLineUser_AndStopsWhenRefused()
        {
            int port = FreePort();
            WriteConfig(port);
            List<string> requests = new List<string>();
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Thread server = new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        HttpListenerContext context = listener.GetContext();
                        string body = new StreamReader(context.Request.InputStream).ReadToEnd();
                        lock (requests) requests.Add(context.Request.Url.AbsolutePath + " " + body);
                        string result = body.Contains("AuthenticateUserSimple")
                            ? "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>false</AuthenticateUserSimpleResult><userID>00000000-0000-0000-0000-000000000000</userID><sessionID /></AuthenticateUserSimpleResponse>"
                            : "<IsLoggedInRemotelyResponse xmlns=\"http://tempuri.org/\"><IsLoggedInRemotelyResult>false</IsLoggedInRemotelyResult></IsLoggedInRemotelyResponse>";
                        byte[] reply = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>" + result + "</soap:Body></soap:Envelope>");
                        context.Response.ContentType = "text/xml; charset=utf-8";
                        context.Response.OutputStream.Write(reply, 0, reply.Length);
                        context.Response.Close();
                    }
                }
                catch (Exception)
                {
                    // the listener was stopped
                }
            });
            server.IsBackground = true;
            server.Start();
            try
            {
                Assert.Equal((int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred, new Autoloader(m_sRoot, new[] { "jdoe", "secret", "BC", "1", "skipuserinteractionui" }).Run());
            }
            finally
            {
                listener.Close();
            }

            Assert.Equal(2, requests.Count);
            Assert.StartsWith("/AutoloaderServices.asmx ", requests[0]);
            Assert.StartsWith("/SecureServices.asmx ", requests[1]);
            Assert.Contains("<userName>jdoe</userName>", requests[1]);
            Assert.Contains("<password>secret</password>", requests[1]);
            Assert.Contains("SessionID has expired", Log());
        }
    }
}
