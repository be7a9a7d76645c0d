using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Xunit;

namespace MultiSite.Tests
{
    public class MultiSiteTests : IDisposable
    {
        private readonly string _root = Path.Combine(Path.GetTempPath(), "multisite_" + Guid.NewGuid().ToString("N"));

        public MultiSiteTests() => Directory.CreateDirectory(_root);

        public void Dispose() => Directory.Delete(_root, true);

        // The classes read "<install path>\Name.config", as the code builds the name.
        private string Install(string name, string configName, string xml)
        {
            var path = Path.Combine(_root, name);
            Directory.CreateDirectory(path);
            File.WriteAllText(path + "\\" + configName, xml);
            return path;
        }

        [Fact]
        public void Remoting_ClientAndServer_ExchangeAndRelayMessages_OverLoopback()
        {
            var port = SoapService.FreePort();
            var server = new RemotingServer(Install("server", "RemotingServer.config",
                "<config><a port=\"" + port + "\"/></config>"));
            var atServer = new List<CommArgs>();
            var gotAtServer = new AutoResetEvent(false);
            server.OnMessageReceived += e => { lock (atServer) atServer.Add(e); gotAtServer.Set(); };

            var client = new RemotingClient(Install("client", "RemotingClient.config",
                "<config><a server=\"127.0.0.1\"/><a serverport=\"" + port + "\"/><a clientid=\"site1\"/></config>"));
            var atClient = new List<CommArgs>();
            var gotAtClient = new AutoResetEvent(false);
            client.OnMessageReceived += e => { lock (atClient) atClient.Add(e); gotAtClient.Set(); };

            // Client to server, with no log listener on the server.
            Assert.True(client.SendMessageToServer(CommArgs.MessageTypeEnum.PlainText, "hello", ""));
            Assert.True(gotAtServer.WaitOne(5000));
            Assert.Equal("hello", atServer[0].Value);
            Assert.Equal("site1", atServer[0].SenderID);

            // Server to the registered client.
            Assert.True(server.SendMessageToClients("site1", CommArgs.MessageTypeEnum.PlainText, "back"));
            Assert.True(gotAtClient.WaitOne(5000));
            Assert.Equal("back", atClient[0].Value);
            Assert.Equal("server", atClient[0].SenderID);

            // "*" relays a client's data through the server to every client.
            Assert.True(client.SendMessageToClients("*", CommArgs.MessageTypeEnum.EventData, new byte[] { 1, 2, 3 }));
            Assert.True(gotAtClient.WaitOne(5000));
            Assert.Equal(CommArgs.MessageTypeEnum.EventData, atClient[1].MessageType);
            Assert.Equal(new byte[] { 1, 2, 3 }, atClient[1].ByteArray);
            // And a text to every client keeps its text (it was relayed through the bytes, and arrived empty).
            Assert.True(client.SendMessageToClients("*", CommArgs.MessageTypeEnum.PlainText, "to all"));
            Assert.True(gotAtClient.WaitOne(5000));
            Assert.Equal("to all", atClient[2].Value);
            // Named sites (';' between them) get it from its sender; a site not registered is skipped.
            Assert.True(client.SendMessageToClients(new List<string> { "site2", "site1" }, CommArgs.MessageTypeEnum.Event, "to site1"));
            Assert.True(gotAtClient.WaitOne(5000));
            Assert.Equal(new[] { "site1", "to site1" }, new[] { atClient[3].SenderID, atClient[3].Value });

            // Closes the server's channel, so that the client's finalizer fails fast at exit.
            System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(System.Runtime.Remoting.Channels.ChannelServices.GetChannel("tcp"));
        }

        [Fact]
        public void Remoting_SendingWhileTheServerIsDown_ReturnsFalse_AndLogsTheError()
        {
            var port = SoapService.FreePort();
            var install = Install("client", "RemotingClient.config",
                "<config><a server=\"127.0.0.1\"/><a serverport=\"" + port + "\"/><a clientid=\"site1\"/></config>");
            var client = new RemotingClient(install);

            Assert.False(client.SendMessageToServer(CommArgs.MessageTypeEnum.PlainText, "hello", ""));
            // The failure is written to the error log of the install path, which the code names with a backslash.
            Assert.Contains("refused", File.ReadAllText(install + "\\error.log"));

            System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(System.Runtime.Remoting.Channels.ChannelServices.GetChannel("tcp"));
        }

        [Fact]
        public void Configuration_LoadsSyncTables_AndLinksEachReferencedTable()
        {
            var install = Install("site", "Global.config",
                "<config><Tables>" +
                "<Table name=\"Orders\" pk=\"OrderID\" maptable=\"GlobalOrders\"/>" +
                "<Table name=\"Lines\" pk=\"OrderID,LineNo\" junction=\"1\">" +
                "<ForeignKeys><ForeignKey field=\"OrderID\" table=\"Orders\"/></ForeignKeys>" +
                "<ExcludeFields><ExcludeField field=\"Stamp\"/></ExcludeFields></Table>" +
                "<Table name=\"Users\" pk=\"UserID\" static=\"true\" syncreferences=\"false\"/>" +
                "<Table name=\"Notes\" pk=\"NoteID\"><ForeignKeys><ForeignKey field=\"UserID\" table=\"Users\"/></ForeignKeys></Table>" +
                "</Tables><ErrorLog><File>" + Path.Combine(_root, "sync.log") + "</File></ErrorLog></config>");
            var config = new Configuration(install);

            var orders = config.SyncTables.GetSyncTable("Orders");
            var lines = config.SyncTables.GetSyncTable("Lines");
            Assert.Equal(new[] { "Lines" }, orders.References);
            Assert.Empty(config.SyncTables.GetSyncTable("Users").References);
            Assert.True(orders.IsGlobalMapped());
            Assert.Equal(new[] { "OrderID", "LineNo" }, lines.PrimaryKeyList);
            Assert.True(lines.IsJunction);
            Assert.Equal("Orders", lines.ForeignKeysReversed["OrderID"]);
            Assert.Equal(new[] { "Stamp" }, lines.ExcludeFields);
            Assert.True(config.SyncTables.GetSyncTable("Users").Static);
            Assert.Null(config.SyncTables.GetSyncTable("Missing"));

            config.LogError("sync failed");
            Assert.Contains("sync failed", File.ReadAllText(config.ErrorFile));
        }

        [Fact]
        public void Configuration_WithNoInstallPath_ReadsGlobalConfigBesideTheAssembly()
        {
            // The assembly's folder was cut at a backslash, which a Linux path lacks (it threw).
            string folder = Path.GetDirectoryName(typeof(Configuration).Assembly.Location);
            string file = Path.Combine(folder, "Global.config");
            File.WriteAllText(file, "<config><ErrorLog/></config>");
            try
            {
                Assert.Equal(folder + "\\error.log", new Configuration().ErrorFile);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void SyncThreadQueue_StartsTheSetupsSites_WhichWorkTheirQueueOnTheirDatabase()
        {
            // The site's database is a listener here: the queue's worker must dial it.
            var sql = new TcpListener(IPAddress.Loopback, 0);
            sql.Start();
            var site = Install("client", "RemotingClient.config",
                "<config><a server=\"127.0.0.1\"/><a serverport=\"" + SoapService.FreePort() + "\"/>" +
                "<a wtsconnectionstring=\"Data Source=127.0.0.1," + ((IPEndPoint)sql.LocalEndpoint).Port + ";Connect Timeout=2;User ID=u;Password=p\"/></config>");
            var queue = new SyncThreadQueue(Install("sync", "setup.config",
                "<setup><MultiSiteServers><Server type=\"client\" installpath=\"" + site + "\"/></MultiSiteServers>" +
                "<ThrottleInterval value=\"10\"/></setup>"));

            queue.Start();
            var accepted = sql.AcceptTcpClientAsync();
            bool dialed = accepted.Wait(10000);
            queue.Stop();
            if (dialed) accepted.Result.Close();
            sql.Stop();
            System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(System.Runtime.Remoting.Channels.ChannelServices.GetChannel("tcp"));

            Assert.True(dialed);
        }

        [Fact]
        public void SyncQueueArgs_SurviveTheirXmlSerialization()
        {
            var args = new AddToSyncQueueArgs(SyncType.SingleField, "site2", "site1", SyncDirection.Incoming);
            args.Table = "Orders";
            args.SingleFieldName = "Status";
            args.SingleFieldValue = "Shipped";
            args.LockOption = LockOptions.Lock;
            args.AddPrimaryKeyValue("OrderID", "42");
            args.SerializedRecords = "<document><Orders><OrderID>42</OrderID></Orders></document>";

            var copy = args.Clone();

            Assert.Equal(SyncType.SingleField, copy.SyncType);
            Assert.Equal("site2", copy.DestinationMachine);
            Assert.Equal("site1", copy.SourceMachine);
            Assert.Equal("Orders", copy.Table);
            Assert.Equal("Status", copy.SingleFieldName);
            Assert.Equal("Shipped", copy.SingleFieldValue);
            Assert.Equal(LockOptions.Lock, copy.LockOption);
            Assert.Equal("42", copy.PrimaryKeyValues["OrderID"]);
            Assert.Equal(args.SerializedRecords, copy.SerializedRecords);
        }

        [Fact]
        public void SyncQueueArgs_KeepEveryPrimaryKeyValue()
        {
            var args = new AddToSyncQueueArgs(SyncType.Normal, "site2", "site1", SyncDirection.Outgoing);
            args.AddPrimaryKeyValue("OrderID", "42");
            args.AddPrimaryKeyValue("LineID", "7");

            var copy = args.Clone();

            Assert.Equal("42", copy.PrimaryKeyValues["OrderID"]);
            Assert.Equal("7", copy.PrimaryKeyValues["LineID"]);
        }
    }
}
