/*
 * Decrypts requests and encrypts responses on the server, using a per-token key read from SQL
 * Server and cached in memory. It acts only when "Token" is in call context, where the
 * authentication server sink places it. The outcome is handed to the response side through the
 * state object. ProcessRequest decides between disabled, missing and used encryption. It sets the
 * "EncryptionMissing" call-context flag when a request should have been encrypted but was not.
 * ProcessResponse re-encrypts with the token's key only when the request was decrypted.
 */
using System;
using System.Data;
using System.IO;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Messaging;

using TormeVex;
using ZALDETIA.RemoteDataAccessSQL;
using Encryption = WeltaRia.WebCommon.Encryption;
using System.Data.SqlClient;

namespace WeltaRia
{
	public class EncryptionServerSink : BaseCustomSink
	{
		private EncryptionStatuses m_eEncryptionStatus;
		private string m_sSqlConnectionString;
        private UserAndMachineCache m_oCache;

        public EncryptionServerSink(SinkCreationData data)
        {
            m_oCache = new UserAndMachineCache();

            foreach (System.Runtime.Remoting.Channels.SinkProviderData myData in data.ConfigurationData.Children)
            {
                if (myData.Name == "sqlconnection")
                {
                    m_sSqlConnectionString = (string)myData.Properties["value"];
                }
				else if (myData.Name == "encryptionstatus")
				{
					m_eEncryptionStatus = (EncryptionStatuses)Convert.ToInt32(myData.Properties["value"]);
				}

            }
        }

		protected override void ProcessRequest(
			ref IMessage message,
			ITransportHeaders headers,
			ref Stream stream,
			ref Object state)
		{
			if (CallContext.GetData("Token") != null)
			{
				// With encryption disabled, headers are not examined and state records that
				// nothing was decrypted.
				if (m_eEncryptionStatus == EncryptionStatuses.EncryptionDisabled)
				{
					state = Convert.ToInt32(EncryptionStatus.EncryptionDisabled);
					return;
				}

			    // An enabled sink receiving an unmarked request only raises the flag. State is not
			    // set here, so the response is not encrypted.
			    if (m_eEncryptionStatus == EncryptionStatuses.EncryptionEnabled && headers["E"] == null)
                {
					CallContext.SetData("EncryptionMissing", true);
				    return;
                }

				if (headers["E"] != null && Convert.ToInt32(headers["E"]) == 1)
				{
					// A token with no database row gives null. In that case IncorrectCredentials
					// is stored in call context before the exception.
					UserAndMachineWithEncKey myUserMachine = GetUserAndMachine((long)CallContext.GetData("Token"));

					if (myUserMachine != null)
					{
						Encryption.Symmetric myEnc = new Encryption.Symmetric(Encryption.Symmetric.Provider.DES, true);

						Encryption.Data myData = new Encryption.Data(myUserMachine.EncryptionKey);

						stream = myEnc.Decrypt(stream, myData, true);

						state = Convert.ToInt32(EncryptionStatus.EncryptionUsed);
					}
					else
					{
						CallContext.SetData("RemotedDataAccessAuthStatus", IDataAccess.RemotedDataAccessAuthStatus.IncorrectCredentials);
						throw new Exception("ERROR - unable to locate token in SQL database - the application must be re-started.");
					}
				}
				else
				{
					state = Convert.ToInt32(EncryptionStatus.EncryptionDisabled);

                    // An unencrypted request is still flagged when the token's stored key is
                    // non-empty. This catches clients that hold a key but did not use it.
                    var isEncryptionEnabled = GetUserAndMachine((long)CallContext.GetData("Token"));
				    if (isEncryptionEnabled != null && isEncryptionEnabled.EncryptionKey != null && isEncryptionEnabled.EncryptionKey.Length > 0)
                        CallContext.SetData("EncryptionMissing", true);

				}
			}
			else
			{
				state = Convert.ToInt32(EncryptionStatus.EncryptionDisabled);
			}
		}

		protected override void ProcessResponse(
			IMessage message,
			ITransportHeaders headers,
			ref Stream stream,
			object state)
		{
			if (CallContext.GetData("Token") != null)
			{
				if (state != null && (EncryptionStatus)state == EncryptionStatus.EncryptionUsed)
				{
					UserAndMachineWithEncKey myUserMachine = GetUserAndMachine((long)CallContext.GetData("Token"));

					if (myUserMachine != null)
					{
						Encryption.Symmetric myEnc = new Encryption.Symmetric(Encryption.Symmetric.Provider.DES, true);

						Encryption.Data myData = new Encryption.Data(myUserMachine.EncryptionKey);

						stream = myEnc.Encrypt(stream, myData, true);

						headers["E"] = Convert.ToInt32(EncryptionStatus.EncryptionUsed).ToString();
					}
				}
			}
		}

		private UserAndMachineWithEncKey GetUserAndMachine(long TokenID)
		{

			UserAndMachineWithEncKey myUserMachine = m_oCache.GetEntry(TokenID);

			if (myUserMachine == null)
			{
				SqlConnection myCon = null;

				try
				{
					myCon = new SqlConnection(m_sSqlConnectionString);
					myCon.Open();

					SqlCommand myCom = new SqlCommand("GetUserAndMachineFromRemoteSQLAccessTokenWithEncKey", myCon);
					myCom.CommandType = CommandType.StoredProcedure;
					myCom.Parameters.AddWithValue("@ID", TokenID);

					SqlDataReader myReader = myCom.ExecuteReader();

					if (myReader.Read())
					{

						byte[] encryptionKey = null;
						if (!myReader.IsDBNull(2))
						{
							encryptionKey = (byte[])myReader[2];
						}
						myUserMachine = new UserAndMachineWithEncKey(myReader.GetGuid(0), myReader.GetGuid(1), encryptionKey);
					}

					myReader.Close();

					if (myUserMachine != null && myUserMachine.EncryptionKey != null)
					{
						m_oCache.AddEntry(myUserMachine, TokenID);
					}
				}
				finally
				{
					// Closing in finally releases the connection when Open, the query or the
					// reader throws.
					if (myCon != null && myCon.State == ConnectionState.Open)
					{
						myCon.Close();
					}
				}
			}
			
			return myUserMachine;
		}
	}
}
