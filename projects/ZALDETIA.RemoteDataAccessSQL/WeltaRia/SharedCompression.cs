/*
 * Decides, per remote method and per user, whether to compress a remoting message stream, and
 * marks the result in the "Z" transport header as a CompressionStatus number. The first time a key
 * is seen the stream is always compressed, and the resulting ratio is stored as a yes/no decision
 * for later calls with the same key. Decisions live in one ConcurrentDictionary per user ID, held
 * in MemoryCache.Default with a five-minute sliding expiration; an empty user ID uses one shared
 * dictionary that never expires. GetUserID turns the "Token" in the call context into a user ID,
 * either from the user cache or from a stored procedure.
 */
using System;
using System.Collections.Concurrent;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Caching;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Messaging;

using TormeVex;
using ZALDETIA.RemoteDataAccessSQL;

namespace WeltaRia
{
	internal static class SharedCompression
	{
		#region Variables

		private static ObjectCache _cache;
		private static UserAndMachineCache _userCache;
		/// <summary>
		/// Decision table for calls made without a user ID; it is kept for the life of the process
		/// and is not held in the memory cache.
		/// </summary>
		private static ConcurrentDictionary<string, bool> _noUserCache;

		#endregion

		#region StaticConstructor

		static SharedCompression()
		{
			_cache = MemoryCache.Default;
			// Compressed size as a whole percentage of the original size; a ratio at or below this
			// value means later calls with the same key are compressed.
			Ratio = 80;

            _noUserCache = new ConcurrentDictionary<string, bool>();
            _userCache = new UserAndMachineCache();
		}

		#endregion

		#region Properties

		public static int Ratio { get; set; }

		#endregion

		#region Methods

		/// <summary>
		/// Replaces the stream through Zip.CompressStream and rewinds the new stream so the caller
		/// reads it from the start.
		/// </summary>
		public static void CompressStream(IMessage message, ref System.IO.Stream stream, ITransportHeaders headers, Guid userID)
		{
			string mesagetKey = BuildKey(message);

			if (string.IsNullOrEmpty(mesagetKey))
			{
				headers["Z"] = Convert.ToInt32(CompressionStatus.CompressionEnabledButNotUsed).ToString();
				return;
			}

			ConcurrentDictionary<string, bool> currentCash = GetCurrentDictonary(userID);

			if (currentCash != null && currentCash.ContainsKey(mesagetKey))
			{
				if (currentCash[mesagetKey])
				{
					stream = Zip.CompressStream(stream, true, true);
					stream.Position = 0;

					headers["Z"] = Convert.ToInt32(CompressionStatus.CompressionUsed).ToString();
				}
				else
				{
					headers["Z"] = Convert.ToInt32(CompressionStatus.CompressionEnabledButNotUsed).ToString();
				}
			}
			else
			{
				var originalLength = stream.Length;
				stream = Zip.CompressStream(stream, true, true);
				stream.Position = 0;
				var newLength = stream.Length;

				// A worked example: 1000 bytes that compress to 700 give 70, so true is stored. If
				// they compress to 850, the ratio is 85 and later calls go uncompressed, though
				// this call's stream stays compressed.
				var compressionRatio = (int)Math.Round((double)(100 * newLength) / originalLength);

				// TryAdd keeps the first stored decision if another thread stored one for the same
				// key in the meantime.
				currentCash.TryAdd(mesagetKey, (compressionRatio <= Ratio));

				headers["Z"] = Convert.ToInt32(CompressionStatus.CompressionUsed).ToString();
			}
		}


		/// <summary>
		/// Follows the same decision rules as CompressStream. It buffers the whole stream into a
		/// byte array, closes the original stream and hands back a new MemoryStream that holds the
		/// zipped bytes.
		/// </summary>
		public static void ZipStream(IMessage message, ref System.IO.Stream stream, ITransportHeaders headers, Guid userID)
		{
			string mesagetKey = BuildKey(message);

			if (string.IsNullOrEmpty(mesagetKey))
			{
				headers["Z"] = Convert.ToInt32(CompressionStatus.CompressionEnabledButNotUsed).ToString();
				return;
			}

			ConcurrentDictionary<string, bool> currentCash = GetCurrentDictonary(userID);

			if (currentCash.ContainsKey(mesagetKey))
			{
				if (currentCash[mesagetKey])
				{
					byte[] MessageContentsZip = Zip.ZipData(RemoteDataAccessSQL.CommonFunctions.ReadFully(stream));
					stream.Close();
					stream = new MemoryStream();
					stream.Write(MessageContentsZip, 0, MessageContentsZip.Length);
					stream.Position = 0;

					headers["Z"] = Convert.ToInt32(CompressionStatus.CompressionUsed).ToString();
				}
				else
				{
					headers["Z"] = Convert.ToInt32(CompressionStatus.CompressionEnabledButNotUsed).ToString();
				}
			}
			else
			{
				var originalLength = stream.Length;

				byte[] MessageContentsZip = Zip.ZipData(RemoteDataAccessSQL.CommonFunctions.ReadFully(stream));
				var newLength = MessageContentsZip.Length;

				stream.Close();
				stream = new MemoryStream();
				stream.Write(MessageContentsZip, 0, MessageContentsZip.Length);
				stream.Position = 0;

				headers["Z"] = Convert.ToInt32(CompressionStatus.CompressionUsed).ToString();

				var compressionRatio = (int)Math.Round((double)(100 * newLength) / originalLength);

				currentCash.TryAdd(mesagetKey, (compressionRatio <= Ratio));

				
			}


		}


		public static Guid GetUserID(string connectionString)
		{
			// With no token in the call context, the call counts as having no user, and the shared
			// table is used.
			if (System.Runtime.Remoting.Messaging.CallContext.GetData("Token") == null) return Guid.Empty;

			UserAndMachineWithEncKey myUserMachine = GetUserAndMachine((long)System.Runtime.Remoting.Messaging.CallContext.GetData("Token"), connectionString);

			return (myUserMachine != null) ? myUserMachine.UserID : Guid.Empty;
		}
		#endregion

		#region PrivateMethods

		private static string BuildKey(IMessage message)
		{
			// A message with no method name gets no key, so it is sent uncompressed and no
			// decision is stored.
			if (message.Properties["__MethodName"] == null) return null;

			string keyBuilder = message.Properties["__MethodName"].ToString();

			var methodSignature = message.Properties["__MethodSignature"];
			if (methodSignature is Type[])
			{
				Type[] parameter = (Type[])message.Properties["__MethodSignature"];
				// Overloads get separate keys, because each parameter type is joined with "-"
				// after the method name.
				keyBuilder = string.Concat(keyBuilder, "-", string.Join<Type>("-", parameter));
			}

			return keyBuilder;
		}


		private static UserAndMachineWithEncKey GetUserAndMachine(long TokenID, string connectionString)
		{
			UserAndMachineWithEncKey myUserMachine = null;

			myUserMachine = _userCache.GetEntry(TokenID);

			if (myUserMachine == null)
			{
				using (SqlConnection myCon = new SqlConnection(connectionString))
				{
					myCon.Open();

					SqlCommand myCom = new SqlCommand("GetUserAndMachineFromRemoteSQLAccessTokenWithEncKey", myCon);
					myCom.CommandType = CommandType.StoredProcedure;
					myCom.Parameters.AddWithValue("@ID", TokenID);

					SqlDataReader myReader = myCom.ExecuteReader();

					// Column 0 is read as the user ID and column 1 as the machine ID. Column 2
					// holds the optional key bytes.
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

					// Only results that have an encryption key are cached. Any other result is
					// looked up in the database again on the next call.
					if (myUserMachine != null && myUserMachine.EncryptionKey != null)
					{
						_userCache.AddEntry(myUserMachine, TokenID);
					}
				}
			}   

			return myUserMachine;
		}

		private static ConcurrentDictionary<string, bool> GetCurrentDictonary(Guid userID)
		{
			if (userID == Guid.Empty)
			{
				return _noUserCache;
			}

			if (_cache.Contains(userID.ToString()))
			{
				var testCache = _cache[userID.ToString()];
				// The entry can expire between Contains and the indexer. In that case a new
				// dictionary is created below.
				if (testCache != null)
				{
					return (ConcurrentDictionary<string, bool>)testCache;
				}
			}

			var newCache = new ConcurrentDictionary<string, bool>();
			var policy = new CacheItemPolicy();
			policy.SlidingExpiration = TimeSpan.FromMinutes(5);
			// Set replaces any entry already stored under the user ID, so decisions already
			// learned for that user start over.
			_cache.Set(new CacheItem(userID.ToString(), newCache), policy);
			return newCache;

		}

		#endregion
	}
}
