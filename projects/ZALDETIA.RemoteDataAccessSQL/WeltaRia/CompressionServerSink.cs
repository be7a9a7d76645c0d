/*
 * Decompresses incoming requests and compresses responses on the server, passing a flag from
 * request to response through the sink's state object. ProcessRequest checks header "Z". When it
 * equals CompressionUsed, the body is decompressed with the configured method and state records
 * CompressionUsed. Otherwise state records CompressionEnabledButNotUsed. ProcessResponse
 * compresses only when state holds CompressionUsed, so an uncompressed request gets an
 * uncompressed reply. Configuration mirrors the client sink and adds an "sqlconnection" string.
 */
using System;
using System.Collections.Concurrent;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Lifetime;
using System.Runtime.Remoting.Messaging;

using TormeVex;
using ZALDETIA.RemoteDataAccessSQL;

namespace WeltaRia
{
	public class CompressionServerSink : BaseCustomSink
	{
	    private CompressionTypes m_eCompressionType;
		private string m_sSqlConnectionString;
    

		public CompressionServerSink(SinkCreationData data)
		{
            m_eCompressionType = CompressionTypes.SharpZipLib;

			foreach (System.Runtime.Remoting.Channels.SinkProviderData myData in data.ConfigurationData.Children)
			{
				if (myData.Name == "compressiontype")
				{
					m_eCompressionType = (CompressionTypes)Convert.ToInt32(myData.Properties["value"]);
				}
                else if (myData.Name == "compressionratio")
                {
                    SharedCompression.Ratio = Convert.ToInt32(myData.Properties["value"]);
                }
				else if (myData.Name == "sqlconnection")
				{
					m_sSqlConnectionString = (string)myData.Properties["value"];
				}
			}

		}

		protected override void ProcessRequest (
			ref IMessage message,
			ITransportHeaders headers,
			ref Stream stream,
			ref Object state)
		{
			if (headers["Z"] != null && Convert.ToInt32((String)headers["Z"]) == (int)CompressionStatus.CompressionUsed)
			{
				switch (m_eCompressionType)
				{
					case CompressionTypes.EnabledButNotUsed:

						state = Convert.ToInt32(CompressionStatus.CompressionEnabledButNotUsed);

						break;
					case CompressionTypes.SharpZipLib:

						stream = Zip.DeCompressStream(stream, true, true);
						stream.Position = 0;

						state = Convert.ToInt32(CompressionStatus.CompressionUsed);
					
						break;
					case CompressionTypes.Zip:
						// As in the client's Zip branch, the body is read fully, the incoming
						// stream closed, and a rewound MemoryStream substituted.
						byte[] MessageContentsZip = Zip.UnZipDataByte(RemoteDataAccessSQL.CommonFunctions.ReadFully(stream));
						stream.Close();
						stream = new MemoryStream();
						stream.Write(MessageContentsZip, 0, MessageContentsZip.Length);
						stream.Position = 0;

						state = Convert.ToInt32(CompressionStatus.CompressionUsed);

						break;
					default:

						throw new Exception("ERROR - unknown compression type has been specified");
				}
			}
			else
			{
				state = Convert.ToInt32(CompressionStatus.CompressionEnabledButNotUsed);
			}
		}


		protected override void ProcessResponse (
			IMessage message,
			ITransportHeaders headers,
			ref Stream stream,
			Object state)
		{
			if (state != null && (int)state == (int)CompressionStatus.CompressionUsed)
			{
				switch (m_eCompressionType)
				{
					case CompressionTypes.EnabledButNotUsed:

						headers["Z"] = Convert.ToInt32(CompressionStatus.CompressionEnabledButNotUsed).ToString();

						break;
					case CompressionTypes.SharpZipLib:

						// The connection string is passed to SharedCompression.GetUserID on each
						// compressed response. Its result goes to the compressor where the client
						// passes Guid.Empty.
						SharedCompression.CompressStream(message, ref stream, headers, SharedCompression.GetUserID(m_sSqlConnectionString));

						break;
					case CompressionTypes.Zip:

						SharedCompression.ZipStream(message, ref stream, headers, SharedCompression.GetUserID(m_sSqlConnectionString));

						break;
					default:

						// An unrecognised type leaves the response as it is. A compressed request
						// with that type would already have thrown in ProcessRequest.
						break;
				}
			}
		}
  

	}
}
