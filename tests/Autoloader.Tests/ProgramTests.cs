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

        private void WriteConfig(int port, string settings = "")
        {
            File.WriteAllText(Path.Combine(m_sRoot, "autoloader.config"),
                "<autoloader><log LogFileName=\"autoloader.log\" />"
                + "<servers RemoteServer1=\"http://127.0.0.1:" + port + "\" AutoloaderService=\"/AutoloaderServices.asmx\""
                + " SecureService=\"/SecureServices.asmx\" AccessConnectionString=\"\"" + settings + " /></autoloader>");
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

        /// <summary>
        /// A local stand-in for the web services: each SOAP call is recorded (path and body) and
        /// answered with the result element that answer gives for its body.
        /// </summary>
        private HttpListener StartServer(int port, List<string> requests, Func<string, string> answer)
        {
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
                        byte[] reply = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>" + answer(body) + "</soap:Body></soap:Envelope>");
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
            return listener;
        }

        [Fact]
        public void Run_SignsInWithTheCommandLineUser_AndStopsWhenRefused()
        {
            int port = FreePort();
            WriteConfig(port);
            List<string> requests = new List<string>();
            HttpListener listener = StartServer(port, requests, body => body.Contains("AuthenticateUserSimple")
                ? "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>false</AuthenticateUserSimpleResult><userID>00000000-0000-0000-0000-000000000000</userID><sessionID /></AuthenticateUserSimpleResponse>"
                : "<IsLoggedInRemotelyResponse xmlns=\"http://tempuri.org/\"><IsLoggedInRemotelyResult>false</IsLoggedInRemotelyResult></IsLoggedInRemotelyResponse>");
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

        [Fact]
        public void Run_SignedIn_MakesItsLocalDatabase_KeepsItsMachineId_AndFindsNoFileToUpdate()
        {
            int port = FreePort();
            Directory.CreateDirectory(Path.Combine(m_sRoot, "cache"));
            WriteConfig(port, " GlobalCacheLocation=\"" + Path.Combine(m_sRoot, "cache") + "\"");
            foreach (string file in new[] { "BlankBraberen.sdf", "DBSchemaUpdater.xml" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Path.Combine(m_sRoot, file));
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "same");
            ApplicationList applications = new ApplicationList();
            applications.Add(new clsApplication { ID = Guid.NewGuid(), Name = "Client", InstallName = "a.txt", BasePath = "\\Client",
                ManifestFile = "<ZALDETIAManifest version=\"1.0\"><Files><file name=\"\\a.txt\" version=\""
                    + new AutoloaderLib.AutoloaderLib(m_sRoot).GenerateHashValue(Path.Combine(m_sRoot, "a.txt")) + "\" filesize=\"4\" filechunk=\"1\" /></Files></ZALDETIAManifest>" });
            List<string> requests = new List<string>();
            // Signs in, hands out the manifest; every other call finds nothing for this client.
            HttpListener listener = StartServer(port, requests, body =>
            {
                if (body.Contains("AuthenticateUserSimple"))
                    return "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>true</AuthenticateUserSimpleResult><userID>11111111-2222-3333-4444-555555555555</userID><sessionID>S1</sessionID></AuthenticateUserSimpleResponse>";
                if (body.Contains("IsLoggedInRemotely"))
                    return "<IsLoggedInRemotelyResponse xmlns=\"http://tempuri.org/\"><IsLoggedInRemotelyResult>" + body.Contains("<SessionID>S1</SessionID>").ToString().ToLower() + "</IsLoggedInRemotelyResult></IsLoggedInRemotelyResponse>";
                if (body.Contains("GetServerManifestForUser"))
                    return "<GetServerManifestForUserResponse xmlns=\"http://tempuri.org/\"><GetServerManifestForUserResult>Success</GetServerManifestForUserResult><xmlApplications>"
                        + System.Security.SecurityElement.Escape(applications.GetSerialization()) + "</xmlApplications></GetServerManifestForUserResponse>";
                if (body.Contains("GetReportingDBVersionAndPKVendors"))
                    return "<GetReportingDBVersionAndPKVendorsResponse xmlns=\"http://tempuri.org/\"><reportingReturnCode>Failed</reportingReturnCode><vendorReturnCode>Failed</vendorReturnCode></GetReportingDBVersionAndPKVendorsResponse>";
                string method = System.Text.RegularExpressions.Regex.Match(body, "<soap:Body><(\\w+)").Groups[1].Value;
                return "<" + method + "Response xmlns=\"http://tempuri.org/\"><" + method + "Result>SystemError</" + method + "Result></" + method + "Response>";
            });
            int first, second;
            try
            {
                first = new Autoloader(m_sRoot, new[] { "jdoe", "secret", "BC", "1", "skipuserinteractionui" }).Run();
                second = new Autoloader(m_sRoot, new[] { "jdoe", "secret", "BC", "1", "skipuserinteractionui" }).Run();
            }
            finally
            {
                listener.Close();
            }
            // The first run makes Braberen.sdf from the blank and a machine id tied to its check
            // file; the second keeps both. The local a.txt matches the server's: nothing to download.
            Assert.Equal((int)AutoLoaderCheckExistingRegistryReturnCode.NoUpdatesNeeded, first);
            Assert.Equal((int)AutoLoaderCheckExistingRegistryReturnCode.NoUpdatesNeeded, second);
            Assert.Single(System.Text.RegularExpressions.Regex.Matches(Log(), "Created new local database"));
            string checkFile = Assert.Single(Directory.GetFiles(m_sRoot, "*.donotcopy"));
            Assert.Equal(Path.GetFileNameWithoutExtension(checkFile), new AutoloaderLib.AutoloaderLib(m_sRoot).GetMID().ToString());
            Assert.Contains(requests, r => r.Contains("<GetServerManifestForUser") && r.Contains("<userID>11111111-2222-3333-4444-555555555555</userID>"));
            Assert.False(File.Exists(Path.Combine(m_sRoot, "AutoloaderManifest.xml")));
        }

        [Fact]
        public void Run_SignedIn_DownloadsTheOutOfDateFileIntoTemp_AndReportsUpdated()
        {
            int port = FreePort();
            Directory.CreateDirectory(Path.Combine(m_sRoot, "cache"));
            WriteConfig(port, " GlobalCacheLocation=\"" + Path.Combine(m_sRoot, "cache") + "\"");
            foreach (string file in new[] { "BlankBraberen.sdf", "DBSchemaUpdater.xml" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Path.Combine(m_sRoot, file));
            byte[] content = Encoding.ASCII.GetBytes("new content");
            File.WriteAllBytes(Path.Combine(m_sRoot, "a.txt"), content);
            string version = new AutoloaderLib.AutoloaderLib(m_sRoot).GenerateHashValue(Path.Combine(m_sRoot, "a.txt"));
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            // The Braberen application's manifest says whether the files come zipped; a.txt is one zlib chunk (zip 1).
            ApplicationList applications = new ApplicationList();
            applications.Add(new clsApplication { ID = Guid.NewGuid(), Name = "Braberen", InstallName = "a.txt", BasePath = "\\Client",
                ManifestFile = "<ZALDETIAManifest version=\"1.0\" zipped=\"True\"><Files><file name=\"\\a.txt\" version=\""
                    + version + "\" filesize=\"11\" filechunk=\"1\" zip=\"1\" /></Files></ZALDETIAManifest>" });
            List<string> requests = new List<string>();
            // Signs in, hands out the manifest and the file's zlib chunk; every other call finds nothing.
            HttpListener listener = StartServer(port, requests, body =>
            {
                if (body.Contains("AuthenticateUserSimple"))
                    return "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>true</AuthenticateUserSimpleResult><userID>11111111-2222-3333-4444-555555555555</userID><sessionID>S1</sessionID></AuthenticateUserSimpleResponse>";
                if (body.Contains("IsLoggedInRemotely"))
                    return "<IsLoggedInRemotelyResponse xmlns=\"http://tempuri.org/\"><IsLoggedInRemotelyResult>true</IsLoggedInRemotelyResult></IsLoggedInRemotelyResponse>";
                if (body.Contains("GetServerManifestForUser"))
                    return "<GetServerManifestForUserResponse xmlns=\"http://tempuri.org/\"><GetServerManifestForUserResult>Success</GetServerManifestForUserResult><xmlApplications>"
                        + System.Security.SecurityElement.Escape(applications.GetSerialization()) + "</xmlApplications></GetServerManifestForUserResponse>";
                if (body.Contains("GetApplicationName"))
                    return "<GetApplicationNameResponse xmlns=\"http://tempuri.org/\"><GetApplicationNameResult>Success</GetApplicationNameResult><applicationName>Braberen</applicationName></GetApplicationNameResponse>";
                if (body.Contains("GetFileChunkNCompress"))
                    return "<GetFileChunkNCompressResponse xmlns=\"http://tempuri.org/\"><GetFileChunkNCompressResult>"
                        + Convert.ToBase64String(Ionic.Zlib.ZlibStream.CompressBuffer(content)) + "</GetFileChunkNCompressResult></GetFileChunkNCompressResponse>";
                if (body.Contains("GetReportingDBVersionAndPKVendors"))
                    return "<GetReportingDBVersionAndPKVendorsResponse xmlns=\"http://tempuri.org/\"><reportingReturnCode>Failed</reportingReturnCode><vendorReturnCode>Failed</vendorReturnCode></GetReportingDBVersionAndPKVendorsResponse>";
                string method = System.Text.RegularExpressions.Regex.Match(body, "<soap:Body><(\\w+)").Groups[1].Value;
                return "<" + method + "Response xmlns=\"http://tempuri.org/\"><" + method + "Result>SystemError</" + method + "Result></" + method + "Response>";
            });
            int result;
            try
            {
                result = new Autoloader(m_sRoot, new[] { "jdoe", "secret", "BC", "1", "skipuserinteractionui" }).Run();
            }
            finally
            {
                listener.Close();
            }
            Assert.Equal((int)AutoLoaderCheckExistingRegistryReturnCode.Success, result);
            Assert.Contains(requests, r => r.Contains("<GetFileChunkNCompress") && r.Contains("<fileName>\\Client\\a.txt</fileName>") && r.Contains("<index>1</index>"));
            Assert.Equal("new content", File.ReadAllText(Path.Combine(m_sRoot, "Temp", "a.txt")));
            Assert.Contains("<File name=\"\\a.txt\" basepath=\"\\Client\" status=\"closed\"", File.ReadAllText(Path.Combine(m_sRoot, "AutoloaderManifest.xml")));
        }
    }
}
