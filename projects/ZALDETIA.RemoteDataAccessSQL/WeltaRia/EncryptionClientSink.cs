/*
 * Encrypts outgoing requests and decrypts responses with a key the caller places in call context
 * under "EncryptionKey". Both directions act only when "encryptionstatus" is configured as
 * EncryptionEnabled and a key is present. Without that setting, the field keeps the enum's default
 * value. Encrypted requests are marked in header "E". A response is decrypted only when its own
 * "E" header parses to 1, so an unencrypted reply passes through unchanged.
 */
using System;
using System.IO;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Lifetime;
using System.Runtime.Remoting.Messaging;

using TormeVex;
using ZALDETIA.RemoteDataAccessSQL;
using Encryption = WeltaRia.WebCommon.Encryption;

namespace WeltaRia
{
	public class EncryptionClientSink : BaseCustomSink
        {
		private EncryptionStatuses m_eEncryptionStatus;

		public EncryptionClientSink(SinkCreationData data)
		{
			foreach (SinkProviderData myData in data.ConfigurationData.Children)
			{
				if (myData.Name == "encryptionstatus")
				{
					m_eEncryptionStatus = (EncryptionStatuses) Convert.ToInt32(myData.Properties["value"]);
				}
			}
		}

		protected override void ProcessRequest(
			ref IMessage message, 
			ITransportHeaders headers, 
			ref Stream stream,
			ref Object state)
		{
			if (m_eEncryptionStatus == EncryptionStatuses.EncryptionEnabled && CallContext.GetData("EncryptionKey") != null)
			{
				byte[] myKey = (byte[]) CallContext.GetData("EncryptionKey");

				// A new DES Symmetric instance is built per call. The decrypting side must use the
				// same key bytes, which the server reads for the token.
				Encryption.Symmetric myEnc = new Encryption.Symmetric(Encryption.Symmetric.Provider.DES, true);

				Encryption.Data myData = new Encryption.Data(myKey);
				
				stream = myEnc.Encrypt(stream, myData, true);

				headers["E"] = Convert.ToInt32(EncryptionStatus.EncryptionUsed).ToString();
			}
		}

		protected override void ProcessResponse(
			IMessage message, 
			ITransportHeaders headers, 
			ref Stream stream,
			Object state)
		{
			if (m_eEncryptionStatus == EncryptionStatuses.EncryptionEnabled && CallContext.GetData("EncryptionKey") != null)
			{
				byte[] myKey = (byte[]) CallContext.GetData("EncryptionKey");

				if (headers["E"] != null && Convert.ToInt32((String)headers["E"])  == 1)
				{
					Encryption.Symmetric myEnc = new Encryption.Symmetric(Encryption.Symmetric.Provider.DES, true);

					Encryption.Data myData = new Encryption.Data(myKey);
				
					stream = myEnc.Decrypt(stream, myData, true);
				}
			}
		}
	}
}
