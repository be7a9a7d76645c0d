/*
 * Runs a .NET Remoting server in this process on a free loopback TCP port. It checks that
 * RemotedUnitConfigurationDataAccess fetches the zipped configuration by the master's ID and then
 * rewrites the line IDs for the master's lines. The server echoes the requested ID in its XML and
 * marks every answer as needing a fix.
 */
using System;
using System.Collections;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using FENMERO.UnitConfigurationDataAccess;
using TormeVex;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace FENMERO.UnitConfigurationDataAccess.Tests
{
    public class RemotedUnitConfigurationDataAccessTests
    {
        /// <summary>The remoting server's side, answering one configuration that came from a hash code.</summary>
        private class Server : MarshalByRefObject, IRemotedUnitConfigurationDataAccess
        {
            public byte[] GetUnitConfiguration(Guid LineItemMasterID, out bool FixXML)
            {
                FixXML = true;
                return Zip.ZipData("<Unit><LineItem ID=\"" + LineItemMasterID + "\"/></Unit>");
            }
        }

        [Fact]
        public void UnitConfiguration_ComesOverTcpAndIsFixedForTheLine()
        {
            int port = SoapService.FreePort();
            var channel = new TcpChannel(new Hashtable { ["port"] = port, ["bindTo"] = "127.0.0.1" }, null, null);
            ChannelServices.RegisterChannel(channel, false);
            try
            {
                RemotingServices.Marshal(new Server(), "UnitConfigurationServer");
                var master = new clsLineItemMaster();
                var line = new clsLineItem();
                master.LineItems.Add(line);
                var data = new RemotedUnitConfigurationDataAccess(new FENMERORemotingConfiguration("127.0.0.1", port, "UnitConfigurationServer"), new RemotedUnitConfigurationDataAccessConfiguration("", false));

                byte[] native = data.UnitConfigurationNative(master, false, out bool needFix);

                Assert.True(needFix);
                // The native bytes hold the server's XML untouched, carrying the master ID that
                // was sent.
                Assert.Equal("<Unit><LineItem ID=\"" + master.LineItemMasterID + "\"/></Unit>", Zip.UnZipData(native));
                // UnitConfiguration applies the fix, swapping the echoed master ID for the single
                // line's ID.
                Assert.Equal("<Unit><LineItem ID=\"" + line.LineItemID + "\" /></Unit>", data.UnitConfiguration(master));
            }
            finally
            {
                ChannelServices.UnregisterChannel(channel);
            }
        }
    }
}
