using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using Xunit;
using ZALDETIA.FENMEROConnectivityTests.Tests;

namespace ZALDETIA.FENMEROConnectivityTests.Tests.UnitTests
{
	/// <summary>
	/// Each check runs against services on this machine at a port where nothing listens, so it
	/// takes its own failure branch.
	/// </summary>
	public class ConnectivityChecksTests
	{
		static ConnectivityChecksTests()
		{
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			// The settings ApplicationConfiguration.dll would give, taken into the cache that
			// TryGetAppConfigSetting reads first.
			Dictionary<string, object> settings = new Dictionary<string, object>
			{
				{ "RemoteServer1", "http://127.0.0.1:" + port + "/" },
				{ "AutoloaderService", "AutoloaderServices.asmx" },
				{ "SecureService", "SecureServices.asmx" },
				{ "WebAuthenticationKey", "key" },
			};
			typeof(FENMEROConnectivityTests).GetField("AppConfigCache", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, settings);
		}

		private static void AssertCannotContact(AConnectivityTest test)
		{
			List<bool> status = new List<bool>();
			test.UpdateStatus += status.Add;

			test.Run();

			Assert.False(test.Success);
			Assert.Equal((int)FENMEROConnectivityTestErrorCodes.UnableToContactWebService, test.ErrorCode);
			Assert.False(string.IsNullOrEmpty(test.ResultMessage));
			Assert.Equal(new[] { true, false }, status);
		}

		[Fact]
		public void WebServiceIsAlive_ServiceDown_ReportsUnableToContact()
		{
			AssertCannotContact(new WebServiceIsAlive());
		}

		[Fact]
		public void BandwidthTest_ServiceDown_ReportsUnableToContact()
		{
			AssertCannotContact(new BandwidthTest());
		}

		[Fact]
		public void ValidUser_SecureServiceDown_ReportsUnableToContact()
		{
			AssertCannotContact(new ValidUser("user", "password"));
		}

		[Fact]
		public void AutoloaderRequired_SignInFails_ReportsUnableToContact()
		{
			AssertCannotContact(new AutoloaderRequired("user", "password"));
		}
	}
}
