namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Where the FENMERO remoting server listens: tcp://IPAddress:PortNumber/ServerName.
    /// </summary>
    public class FENMERORemotingConfiguration
    {
        public FENMERORemotingConfiguration(string ipAddress, int portNumber, string serverName)
        {
            this.IPAddress = ipAddress;
            this.PortNumber = portNumber;
            this.ServerName = serverName;
        }

        public string IPAddress { get; }

        public int PortNumber { get; }

        public string ServerName { get; }

        /// <summary>Whether the client works through this server (the ThreadManager's threads slow down under it).</summary>
        public bool Enabled { get; set; }
    }
}
