/*
 * Shared names for transport headers, call context slots, sink configuration entries and
 * assembly-qualified type strings used by the sinks.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
	public static class RDAConstants
	{
		// definitions of header names
		public const string COMPRESSION_HEADER_NAME			= "Z";
		public const string AUTH_HEADER_NAME				= "S";
		public const string ENCRYPTION_HEADER_NAME			= "E";
		public const string TOKEN_HEADER_NAME				= "T";

		/// <summary>
		/// TOKEN_NAME, ENCRYPTION_MISSING_NAME, REMOTE_AUTH_STATUS and ENCRYPTION_KEY name call
		/// context slots that the encryption sinks read and write.
		/// </summary>
		public const string TOKEN_NAME						= "Token";			
		/// <summary>
		/// SQLCONNECTION_NAME and ENCRYPTION_STATUS are matched against configuration child names
		/// in the sink constructors, which then read each entry's value property.
		/// </summary>
		public const string SQLCONNECTION_NAME				= "sqlconnection";
		public const string ENCRYPTION_MISSING_NAME			= "EncryptionMissing";

		public const string ENCRYPTION_STATUS				= "encryptionstatus";
		public const string COMPRESSION_STATUS				= "compressiontype";
		public const string COMPRESSION_RATIO               = "compressionratio";
		public const string REMOTE_AUTH_STATUS              = "RemotedDataAccessAuthStatus";

		internal const string								CUSTOM_SERVER_SINK_PROVIDER = 
			"ZALDETIA.RemoteDataAccessSQL.CustomSinks.CustomServerSinkProvider,  RemoteDataAccessSQL";
		internal const string								LOGGING_SERVER_SINK = 
			"ZALDETIA.RemoteSQLAccess.ServerFunctionLogSink,  RemoteSQLAccess";

		public const string ENCRYPTION_KEY = "EncryptionKey";
	}
}
