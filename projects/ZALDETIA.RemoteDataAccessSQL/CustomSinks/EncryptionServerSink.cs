/*
 * Server-side counterpart that decrypts incoming requests and encrypts replies with a key stored
 * in SQL Server for each login token. ProcessRequest reads the token from the call context and
 * looks up the key through GetUserAndMachine. It records in the sink state whether the request was
 * decrypted. ProcessResponse encrypts the reply only when that state is EncryptionUsed, so a reply
 * is encrypted only if its request was. When the client could have encrypted but did not, the
 * ENCRYPTION_MISSING_NAME call context slot is set to true.
 */
using System;
using System.IO;
using System.Data.SqlClient;
using System.Data;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Lifetime;

using TormeVex;
using WeltaRia.WebCommon.Encryption;

namespace ZALDETIA.RemoteDataAccessSQL.CustomSinks
{
	#region EncryptionServerSink

	public class EncryptionServerSink : BaseCustomSink
	{
		private EncryptionStatuses m_eEncryptionStatus;

		private String m_sSqlConnectionString = null;

		/// <summary>
		/// Holds lookups by token so the database is queried only on a miss; GetUserAndMachine
		/// decides which entries are kept.
		/// </summary>
		private UserAndMachineCache m_oCache = null;
			
		public EncryptionServerSink(SinkCreationData data)
		{
			// the server sink needs to access the SQL database
			m_oCache = new UserAndMachineCache();
            // Reads the connection string and the encryption mode from the configuration children
            // and ignores entries with other names.
            foreach (SinkProviderData sinkEntry in data.ConfigurationData.Children)
            {
                // Key: sqlconnection, Value: Connection string
                if (sinkEntry.Name == RDAConstants.SQLCONNECTION_NAME) 
                {
                    m_sSqlConnectionString = (String)sinkEntry.Properties["value"];
                }
                // Key: encryption_status, Value: 
                else if (sinkEntry.Name == ZALDETIA.RemoteDataAccessSQL.RDAConstants.ENCRYPTION_STATUS) 
                {
                    m_eEncryptionStatus = (EncryptionStatuses)System.Convert.ToInt32(sinkEntry.Properties["value"]);
                }
            }
		}


		protected override void ProcessRequest(ref IMessage message,
			ITransportHeaders headers, ref Stream stream, ref object state)
		{
			// Check for the token (user must be logged in in order
			// to have entered this encryption sink...
			if (CallContext.GetData(RDAConstants.TOKEN_NAME) != null)
			{
				// Disabled mode passes the request through unchanged, and state 2 tells
				// ProcessResponse not to encrypt.
				if( m_eEncryptionStatus == EncryptionStatuses.Disabled )
				{
					state = Convert.ToInt32(EncryptionStatus.EncryptionDisabled);
					return;
				}

				// An Auto-mode request without the header is left as is, and state is not assigned
				// on this path.
				if (m_eEncryptionStatus == EncryptionStatuses.Auto &&
					headers[RDAConstants.ENCRYPTION_HEADER_NAME] == null)
				{
					// sends its capability: "I CAN HANDLE ENCRYPTION".
					CallContext.SetData(RDAConstants.ENCRYPTION_MISSING_NAME, true);
					return;
				}

				if ((headers[RDAConstants.ENCRYPTION_HEADER_NAME] != null) &&
                    (Convert.ToInt32(headers[RDAConstants.ENCRYPTION_HEADER_NAME]) ==
                        Convert.ToInt32(EncryptionStatus.EncryptionUsed)))
				{
					// The token slot must hold a boxed long; any other type makes this cast throw
					// InvalidCastException.
					UserAndMachineWithEncKey userAndMachine = GetUserAndMachine((long)CallContext.GetData(RDAConstants.TOKEN_NAME));
					if (userAndMachine != null)
					{
						Symmetric sym = new Symmetric(Symmetric.Provider.Rijndael, true);
						Data key = new Data(userAndMachine.EncryptionKey);
						stream = sym.Decrypt(stream, key, true);

						state = Convert.ToInt32(EncryptionStatus.EncryptionUsed);
					}
					else
					{
						CallContext.SetData(RDAConstants.REMOTE_AUTH_STATUS, ZALDETIA.IDataAccess.RemotedDataAccessAuthStatus.InvalidToken);

						throw new Exception("ERROR - unable to locate token in SQL database - the application must be re-started.");
					}
				}
				else
				{
					// Reached when the header carries a value other than 1, or when no header was
					// sent and the mode is neither Auto nor Disabled.
					state = Convert.ToInt32(EncryptionStatus.EncryptionDisabled);
					UserAndMachineWithEncKey userAndMachine = GetUserAndMachine((long)CallContext.GetData(RDAConstants.TOKEN_NAME));
					// Only users with a non-empty stored key are flagged as sending without
					// encryption.
					if (userAndMachine != null &&
						userAndMachine.EncryptionKey != null &&
						userAndMachine.EncryptionKey.Length != 0)
					{
						CallContext.SetData(RDAConstants.ENCRYPTION_MISSING_NAME, true);
					}
				}
			}
			else
			{
				state = Convert.ToInt32(EncryptionStatus.EncryptionDisabled);
				return;
			}

		}

		protected override void ProcessResponse(IMessage message,
			ITransportHeaders headers, ref Stream stream, Object state)
		{
			// Check for the token (user must be logged in in order
			// to have entered this encryption sink...
			if (CallContext.GetData(RDAConstants.TOKEN_NAME) != null &&
                state != null && 
                (EncryptionStatus)state == EncryptionStatus.EncryptionUsed)
			{
				UserAndMachineWithEncKey userAndMachine = GetUserAndMachine((long)CallContext.GetData(RDAConstants.TOKEN_NAME));

				if (userAndMachine != null)
				{
					Symmetric sym = new Symmetric(Symmetric.Provider.Rijndael, true);
					Data key = new Data(userAndMachine.EncryptionKey);
					stream = sym.Encrypt(stream, key, true);

					// Sets "1" so the client sink decrypts the reply.
					headers[RDAConstants.ENCRYPTION_HEADER_NAME] =
                        Convert.ToInt32(EncryptionStatus.EncryptionUsed).ToString();
				}
			}
		}

		/// <summary>
		/// Returns null when the stored procedure yields no row; otherwise builds an entry from the
		/// row's two GUID columns and its optional key.
		/// </summary>
		private UserAndMachineWithEncKey GetUserAndMachine(long TokenID)
		{
			UserAndMachineWithEncKey ou = m_oCache.GetEntry(TokenID);
			if (ou == null)
			{
				SqlConnection myConnection = null;	
                try
                {
                    myConnection = new SqlConnection(m_sSqlConnectionString);
                    myConnection.Open();
                    SqlCommand myCommand = new SqlCommand("GetUserAndMachineFromRemoteSQLAccessTokenWithEncKey", myConnection);
                    myCommand.CommandType = CommandType.StoredProcedure;
                    myCommand.Parameters.AddWithValue("@ID", TokenID);
                    SqlDataReader myReader = myCommand.ExecuteReader();
                    if (myReader.Read())
                    {
                        //  When an existing user has not been assigned an encryption key, this is NULL.
                        byte[] encKey = null;

                        // Column 2 may be NULL, so the key stays null instead of failing the
                        // byte[] cast.
                        if (!myReader.IsDBNull(2))
                        {
                            encKey = (byte[])myReader[2];
                        }

                        ou = new UserAndMachineWithEncKey(myReader.GetGuid(0), myReader.GetGuid(1), encKey);
                    }
                    myReader.Close();
                    // Entries with a null key are not cached, so every request for such a token
                    // queries the database again.
                    if ((ou != null) &&
                        (ou.EncryptionKey != null))
                    {
                        // Cache whenever both the user and machine are known
                        m_oCache.AddEntry(ou, TokenID);
                    }
                }
                finally
                {
                    // Closes the connection even when the command or reader throws, and skips one
                    // that never opened.
                    if (myConnection != null &&
                        myConnection.State == ConnectionState.Open)
                    {
                        myConnection.Close();
                    }
                }
            }

			return ou;
		}
	}

	#endregion
}
