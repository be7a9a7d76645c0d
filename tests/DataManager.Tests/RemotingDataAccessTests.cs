using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Threading;
using DataManager;
using DataManager.DataAccess;
using EldaRix;
using Xunit;

namespace DataManager.Tests
{
	/// <summary>
	/// Hosts EldaRix.DbConnect on a tcp channel bound to 127.0.0.1, in its own AppDomain, as
	/// web.config registers it.
	/// </summary>
	public class DbConnectHost : MarshalByRefObject
	{
		public string Start()
		{
			IDictionary props = new Hashtable();
			props["port"] = 0;
			props["bindTo"] = "127.0.0.1";
			// machineName sets the host written into the returned URL, so the client dials
			// loopback.
			props["machineName"] = "127.0.0.1";
			TcpChannel channel = new TcpChannel(props, null, null);
			ChannelServices.RegisterChannel(channel, false);
			RemotingConfiguration.RegisterWellKnownServiceType(typeof(DbConnect), "DbConnect.rem", WellKnownObjectMode.SingleCall);
			return channel.GetUrlsForUri("DbConnect.rem")[0];
		}
	}

	public class RemotingDataAccessTests
	{
		[Fact]
		public void UpdateCommonScriptZip_TravelsToDbConnectWhichOpensTheRewrittenSqlServer()
		{
			string logFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RemotingLog.txt");
			// Clearing the log first means the Contains check below only sees entries from this
			// run.
			File.Delete(logFile);
			AppDomainSetup setup = new AppDomainSetup();
			setup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory;
			// The server domain reads the same configuration file as the test domain.
			setup.ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
			AppDomain server = AppDomain.CreateDomain("DbConnectServer", null, setup);
			// Stands where the SQL Server would: it only counts the connections DbConnect opens.
			TcpListener sql = new TcpListener(IPAddress.Loopback, 0);
			sql.Start();
			int connections = 0;
			Thread accept = new Thread(() =>
			{
				// AcceptSocket throws SocketException once sql.Stop() runs in the finally block,
				// which ends this loop.
				try { while (true) { Socket client = sql.AcceptSocket(); Interlocked.Increment(ref connections); client.Close(); } }
				catch (SocketException) { }
			});
			accept.IsBackground = true;
			accept.Start();
			try
			{
				// DbConnectHost derives from MarshalByRefObject, so this returns a proxy and Start
				// runs inside the server domain.
				DbConnectHost host = (DbConnectHost)server.CreateInstanceAndUnwrap(typeof(DbConnectHost).Assembly.FullName, typeof(DbConnectHost).FullName);
				string url = host.Start();
				ChannelServices.RegisterChannel(new TcpClientChannel(), false);
				// Uses SQL Server's "host,port" form to name the listener's port.
				string sqlServer = "127.0.0.1," + ((IPEndPoint)sql.LocalEndpoint).Port;

				IDataAccess data = DataProvider.GetInstance(ConnectionType.Remoting, "tester", "secret", url, sqlServer, "", "", "");
				// The Data Source here is not the listener, so a nonzero connection count below
				// shows the server given as sqlServer was dialed instead.
				data.SetConnectionString("Data Source=DBHOST;Initial Catalog=Enterprise;Connect Timeout=2");

				Assert.Equal(-1, data.UpdateCommonScriptZip("print 'script'"));
				Assert.True(connections > 0);
				Assert.Contains("UpdateCommonScript failed (tester)", File.ReadAllText(logFile));
			}
			finally
			{
				sql.Stop();
				AppDomain.Unload(server);
			}
		}
	}
}
