using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Contexts;

namespace ZALDETIA.RemoteDataAccessSQL.CustomSinks
{
	/// <summary>
	/// This holds the configuration data for a sink
	/// </summary>
	public class SinkCreationData
	{
		/// <summary>
		/// Holds the sink's child entries; each sink reads its settings from Name and
		/// Properties["value"].
		/// </summary>
		public readonly SinkProviderData ConfigurationData;

        public SinkCreationData(SinkProviderData configurationData)
		{
			this.ConfigurationData = configurationData;
		}
	}

	/// <summary>
	/// This holds the configuration data for a client sink
	/// </summary>
	public class ClientSinkCreationData : SinkCreationData
	{

		public readonly IChannelSender Channel;
		public readonly string Url;
		public readonly object RemoteChannelData;

        public ClientSinkCreationData(SinkProviderData configurationData,
			IChannelSender channel, string url, object remoteChannelData)
			: base(configurationData)
		{
			this.Channel = channel;
			this.Url = url;
			this.RemoteChannelData = remoteChannelData;
		}
	}

	/// <summary>
	/// This holds the configuration data for a server sink
	/// </summary>
	public class ServerSinkCreationData : SinkCreationData
	{

		public readonly IChannelReceiver Channel;

        public ServerSinkCreationData(SinkProviderData configurationData,
			IChannelReceiver channel)
			: base(configurationData)
		{
			this.Channel = channel;
		}
	}
}
