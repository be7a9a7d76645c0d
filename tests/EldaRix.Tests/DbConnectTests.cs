/*
 * Exercises DbConnect through a remoting proxy in the test's own domain. Each connection string is
 * encrypted with DataProtection and points at a loopback port where no SQL Server answers. Remote
 * registers the tcp channel once under a lock, caches the URL and hands each test a proxy, so
 * tests that run together share one channel. The tests check that server failures turn into fixed
 * results (-1, 0, "", null), that calls and failures are logged to RemotingLog.FileName, and how
 * the private QuoteDatabaseName brackets names.
 */
using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Threading;
using EldaRix;
using Xunit;
using ZALDETIAShared.Components;

namespace EldaRix.Tests
{
	public class DbConnectTests
	{
		private static readonly object m_pHostLock = new object();
		private static string m_sUrl;

		/// <summary>Hosts DbConnect as web.config registers it, on a tcp channel at 127.0.0.1.</summary>
		private static DbConnect Remote()
		{
			lock (m_pHostLock)
			{
				if (m_sUrl == null)
				{
					// Loads the service registrations from web.config, while the channel is added
					// separately on a free port.
					RemotingConfiguration.Configure(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "web.config"), false);
					int port = SoapService.FreePort();
					IDictionary props = new Hashtable();
					props["port"] = port;
					props["bindTo"] = "127.0.0.1";
					// The fixed channel name could not be registered twice in one domain, so the
					// null check keeps this block to a single run.
					props["name"] = "DbConnectTests";
					ChannelServices.RegisterChannel(new TcpChannel(props, null, null), false);
					m_sUrl = "tcp://127.0.0.1:" + port + "/DbConnect.rem";
				}
				return (DbConnect)Activator.GetObject(typeof(DbConnect), m_sUrl);
			}
		}

		private static string Connection(int port)
		{
			// Encrypted before sending; Connect Timeout=3 limits how long each failing call waits.
			return DataProtection.Encrypt("Data Source=127.0.0.1," + port + ";Initial Catalog=ParadigmPlus;User ID=u;Password=p;Connect Timeout=3");
		}

		private static string Log()
		{
			return File.Exists(RemotingLog.FileName) ? File.ReadAllText(RemotingLog.FileName) : "";
		}

		[Fact]
		public void RemoteCallDecryptsTheConnectionAndReachesItsServer_FailureIsLoggedAndGivesMinusOne()
		{
			// A listener stands where the connection string points; the call must dial it.
			TcpListener sql = new TcpListener(IPAddress.Loopback, 0);
			sql.Start();
			int accepted = 0;
			// accepted is set only after a client has connected, so it stays 0 if DbConnect never
			// dials, and the catch ends the thread once the listener stops.
			Thread t = new Thread(() => { try { sql.AcceptTcpClient().Close(); accepted = 1; } catch (Exception) { } });
			t.Start();
			// A unique user name ties the log lines checked below to this call.
			string user = "lead-" + Guid.NewGuid();

			DbConnect db = Remote();
			Assert.True(RemotingServices.IsTransparentProxy(db));
			int leadTime = db.GetCommonLeadTime(Connection(((IPEndPoint)sql.LocalEndpoint).Port), user);

			// Waits at most 5 seconds for the listener thread before the listener is stopped.
			t.Join(5000);
			sql.Stop();
			Assert.Equal(1, accepted);
			Assert.Equal(-1, leadTime);
			string log = Log();
			Assert.Contains("GetCommonLeadTime (" + user + ")", log);
			Assert.Contains("GetCommonLeadTime failed (" + user + ")", log);
		}

		[Fact]
		public void UpdateCommonScriptZip_SkipsAnUnchangedScriptAndFailsOtherwise()
		{
			DbConnect db = Remote();
			// FreePort gives a port with nothing listening, so every server call fails.
			string conn = Connection(SoapService.FreePort());
			ZipManager zip = new ZipManager();
			int len = 0;

			// The stored script reads as empty when the server can't be reached, so a blank
			// script is unchanged: nothing is written and 1 comes back.
			byte[] blank = zip.CompressString("  \r\n", ref len);
			// CompressString sets len through its ref parameter, and that value is passed along
			// with the bytes.
			Assert.Equal(1, db.UpdateCommonScriptZip(conn, "u", blank, len));

			byte[] script = zip.CompressString("Sub Main()", ref len);
			Assert.Equal(-1, db.UpdateCommonScriptZip(conn, "u", script, len));
		}

		[Fact]
		public void ReadsFallBackToTheirDefaultsWhenTheServerFails()
		{
			DbConnect db = Remote();
			string conn = Connection(SoapService.FreePort());
			// Starts at -5, so seeing 0 afterwards shows the call wrote size through its ref
			// parameter.
			int size = -5;

			Assert.Equal(0, db.GetCommonScriptLen(conn, "u"));
			Assert.Equal("", db.GetCommonMoniker(conn, "u"));
			Assert.Null(db.GetCommonLock(conn, "u"));
			Assert.Null(db.GetNonConfiguredPartsZip(conn, "u", "NC", "BR"));
			Assert.Equal(0, db.AddPKLibrary(conn, "u", "Lib"));
			byte[] zip = db.GetCommonProjectZip(conn, "u", ref size);
			Assert.Equal(0, size);
			Assert.Equal("", new ZipManager().DecompressString(zip, size));
		}

		[Fact]
		public void QuoteDatabaseName_BracketsOnceAndEscapesClosingBrackets()
		{
			MethodInfo quote = typeof(DbConnect).GetMethod("QuoteDatabaseName", BindingFlags.NonPublic | BindingFlags.Static);
			Func<string, string> q = s => (string)quote.Invoke(null, new object[] { s });

			Assert.Equal("[Sales]", q("Sales"));
			Assert.Equal("[Sales]", q("[Sales]"));
			// A closing bracket inside the name is doubled: a]b gives [a]]b].
			Assert.Equal("[a]]b]", q("a]b"));
			// Input that is already bracketed and escaped comes back unchanged rather than being
			// escaped again.
			Assert.Equal("[a]]b]", q("[a]]b]"));
			Assert.Equal("[]", q(null));
		}
	}
}
