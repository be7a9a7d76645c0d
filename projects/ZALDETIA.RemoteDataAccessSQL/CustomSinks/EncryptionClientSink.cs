/*
 * Encrypts outgoing remoting request streams and decrypts replies on the client, driven by a
 * configured mode and a per-call key. The key is read from the call context slot named by
 * ENCRYPTION_KEY in both directions, so a request and its reply use the same key. A request is
 * encrypted only when the mode is Auto and a key is present, and is then marked with the
 * encryption header. A reply is decrypted only when the server set that same header.
 */
using System;
using System.IO;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Channels;
using TormeVex;
using WeltaRia.WebCommon.Encryption;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL.CustomSinks
{
    #region EncryptionClientSink

    public class EncryptionClientSink : BaseCustomSink
    {
        private EncryptionStatuses m_eEncryptionStatus;

        public EncryptionClientSink(SinkCreationData data)
        {

            // Only a child entry named by ENCRYPTION_STATUS is read; without one the mode stays at
            // the enum's default value.
            foreach (SinkProviderData sinkEntry in data.ConfigurationData.Children)
            {
                // Key: encryption_status, Value: 
                if (sinkEntry.Name == RDAConstants.ENCRYPTION_STATUS)
                {
                    m_eEncryptionStatus = (EncryptionStatuses)Convert.ToInt32(sinkEntry.Properties["value"]);
                }
            }

        }


        protected override void ProcessRequest(ref IMessage message,
            ITransportHeaders headers, ref Stream stream, ref object state)
        {
            if (m_eEncryptionStatus == EncryptionStatuses.Auto &&
                CallContext.GetData(RDAConstants.ENCRYPTION_KEY) != null)
            {
                byte[] encKey = (byte[])CallContext.GetData(RDAConstants.ENCRYPTION_KEY);
                Symmetric sym = new Symmetric(Symmetric.Provider.Rijndael, true);
                Data key = new Data(encKey);
                stream = sym.Encrypt(stream, key, true);

                // Marks the message with "1", the integer value of EncryptionUsed, so the server
                // sink knows to decrypt it.
                headers[RDAConstants.ENCRYPTION_HEADER_NAME] =
                    Convert.ToInt32(EncryptionStatus.EncryptionUsed).ToString();
            }

        }

        protected override void ProcessResponse(IMessage message,
            ITransportHeaders headers, ref Stream stream, Object state)
        {
            if (m_eEncryptionStatus == EncryptionStatuses.Auto &&
                CallContext.GetData(RDAConstants.ENCRYPTION_KEY) != null)
            {
                byte[] encKey = (byte[])CallContext.GetData(RDAConstants.ENCRYPTION_KEY);

                // Check for encryption in the headers
                if ((headers[RDAConstants.ENCRYPTION_HEADER_NAME] != null) &&
                    (Convert.ToInt32(headers[RDAConstants.ENCRYPTION_HEADER_NAME]) ==
                        Convert.ToInt32(EncryptionStatus.EncryptionUsed)))
                {
                    Symmetric sym = new Symmetric(Symmetric.Provider.Rijndael, true);
                    Data key = new Data(encKey);
                    stream = sym.Decrypt(stream, key, true);
                }
            }

        }
    }

    #endregion
}
