/*
 * Checks that FENMEROConnectivityTests reads settings from its application configuration. It also
 * checks that each connectivity test, run against an unreachable local service, reports failure
 * with the unable-to-contact code. The static constructor runs once, before any test in the class,
 * and writes BraberenIP.config pointing the services at a local port. AssertCannotContact then
 * runs one test and checks its success flag, error code, result message and status updates.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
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
			int port = SoapService.FreePort();
			// TryGetAppConfigSetting reads clsApplicationConfiguration of the ApplicationConfiguration.dll
			// beside it, whose plain BraberenIP.config points the services at this machine.
			File.WriteAllText(Path.Combine(Path.GetDirectoryName(typeof(FENMEROConnectivityTests).Assembly.Location), "BraberenIP.config"),
				"<configuration><servers RemoteServer1=\"http://127.0.0.1:" + port + "/\" AutoloaderService=\"AutoloaderServices.asmx\"" +
				" SecureService=\"SecureServices.asmx\" WebAuthenticationKey=\"key\" /></configuration>");
		}

		private static void AssertCannotContact(AConnectivityTest test)
		{
			List<bool> status = new List<bool>();
			// Records every UpdateStatus value in order; a failed run must raise exactly two, true
			// and then false.
			test.UpdateStatus += status.Add;

			test.Run();

			Assert.False(test.Success);
			Assert.Equal((int)FENMEROConnectivityTestErrorCodes.UnableToContactWebService, test.ErrorCode);
			Assert.False(string.IsNullOrEmpty(test.ResultMessage));
			Assert.Equal(new[] { true, false }, status);
		}

		[Fact]
		public void TryGetAppConfigSetting_ReadsApplicationConfigurationDll()
		{
			string sRemoteServer = null, sError;
			// Starts as true, so the assert below proves the setting was read as false and not
			// left untouched.
			bool bAllowDataCaching = true;

			Assert.True(FENMEROConnectivityTests.TryGetAppConfigSetting<string>("RemoteServer1", ref sRemoteServer, out sError), sError);
			Assert.StartsWith("http://127.0.0.1:", sRemoteServer);
			Assert.True(FENMEROConnectivityTests.TryGetAppConfigSetting<bool>("AllowDataCaching", ref bAllowDataCaching, out sError));
			Assert.False(bAllowDataCaching);
			// An unknown setting name makes the read report failure.
			Assert.False(FENMEROConnectivityTests.TryGetAppConfigSetting<string>("NoSuchSetting", ref sRemoteServer, out sError));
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
