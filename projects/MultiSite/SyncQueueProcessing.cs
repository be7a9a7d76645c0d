/*
 * Queues database sync work between multi-site machines and replays it. AddToSyncQueueArgs
 * describes one unit of work: sync type, table, primary-key values, an optional single field or
 * custom SQL, a lock option, and source and destination. It round-trips that description through a
 * SyncData XML fragment. SyncQueueProcessing writes the fragment into the queue through
 * MultiSiteAddSyncQueue. ProcessQueueItem later reads one row back: outgoing rows are expanded
 * into serialized records, zipped and sent to the destination over the remoting object, while
 * incoming rows are applied locally and logged to queue history. Payloads received over remoting
 * are re-queued as incoming work, which links the two sides.
 */
using System;
using System.Data;

using System.Data.SqlClient;
using System.IO;
using System.Xml;
using TormeVex;
using CommArgs = MultiSite.CommArgs;

namespace MultiSite
{



	public class AddToSyncQueueArgs
	{
		private SyncType m_SyncType;
		private System.Collections.Generic.Dictionary<string, string> m_PrimaryKeyValues;
		private string m_sField;
		private string m_sFieldValue;
		private string m_sTable;
		private string m_sSourceMachine;
		private string m_sDestinationMachine;
		private SyncDirection m_SyncDirection;
		/// <summary>
		/// Raw XML of the record data. Serialize embeds it unescaped and LoadSerialization reads it
		/// back as inner XML, so it must be well-formed XML content.
		/// </summary>
		private string m_sSerializedRecords;
		private string m_sCustomSqlStatement;

		/// <summary>
		/// Defaults to a Normal outgoing sync with no machines set. Both constructors end up
		/// creating an empty primary-key dictionary.
		/// </summary>
		public AddToSyncQueueArgs()
			: this(SyncType.Normal, null, null, SyncDirection.Outgoing)
		{
		}

		/// <summary>
		/// NoChange unless a caller sets it. The incoming SingleField path also forces NoChange
		/// regardless of this value.
		/// </summary>
		private LockOptions m_LockOption = LockOptions.NoChange;

		public AddToSyncQueueArgs(SyncType st, string dest, string src, SyncDirection direction)
		{
			m_SyncType = st;
			m_sDestinationMachine = dest;
			m_sSourceMachine = src;
			m_SyncDirection = direction;

			m_PrimaryKeyValues = new System.Collections.Generic.Dictionary<string, string>();
		}

		/// <summary>
		/// Dictionary.Add throws if the same field name is added twice, so each key field may
		/// appear only once.
		/// </summary>
		public void AddPrimaryKeyValue(string PKField, string PKValue)
		{
			m_PrimaryKeyValues.Add(PKField, PKValue);
		}

		public string SingleFieldName
		{
			get { return m_sField; }
			set { m_sField = value; }
		}

		public string CustomSqlStatement
		{
			get { return m_sCustomSqlStatement; }
			set { m_sCustomSqlStatement = value; }
		}

		public string SingleFieldValue
		{
			get { return m_sFieldValue; }
			set { m_sFieldValue = value; }
		}

		public SyncType SyncType
		{
			get { return m_SyncType; }
			set { m_SyncType = value; }
		}

		public string DestinationMachine
		{
			get { return m_sDestinationMachine; }
			set { m_sDestinationMachine = value; }
		}

		public string SourceMachine
		{
			get { return m_sSourceMachine; }
			set { m_sSourceMachine = value; }
		}

		public SyncDirection SyncDirection
		{
			get { return m_SyncDirection; }
			set { m_SyncDirection = value; }
		}

		public string Table
		{
			get { return m_sTable; }
			set { m_sTable = value; }
		}

		public LockOptions LockOption
		{
			get { return m_LockOption; }
			set { m_LockOption = value; }
		}

		public System.Collections.Generic.Dictionary<string, string> PrimaryKeyValues
		{
			get { return m_PrimaryKeyValues; }
		}

		public string SerializedRecords
		{
			get { return m_sSerializedRecords; }
			set { m_sSerializedRecords = value; }
		}

		/// <summary>
		/// Deep copy made by serializing to XML and parsing it back. SyncDirection is not part of
		/// the XML, so the copy always has the default Outgoing direction. Any failure returns null
		/// instead of throwing.
		/// </summary>
		public AddToSyncQueueArgs Clone()
		{
			try
			{
				string sData = Serialize();

				AddToSyncQueueArgs e = new AddToSyncQueueArgs();
				e.LoadSerialization(sData);

				return e;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Writes a SyncData element. Type, Destination, Source, Table, LockOption and PKValues are
		/// always written; SingleField, SingleFieldValue, CustomSqlStatement and SerializedRecords
		/// are written only when non-empty. Enums are written as integers, for example
		/// SyncType.SingleField becomes &lt;Type&gt;2&lt;/Type&gt;.
		/// </summary>
		public string Serialize()
		{
			MemoryStream ms = new MemoryStream();

			XmlWriterSettings ws = new XmlWriterSettings();
			ws.OmitXmlDeclaration = true;

			// With the declaration omitted, the output is a bare fragment starting at <SyncData>.
			XmlWriter xw = XmlWriter.Create(ms, ws);

			xw.WriteStartElement("SyncData");

			xw.WriteElementString("Type", ((int) m_SyncType).ToString());
			xw.WriteElementString("Destination", m_sDestinationMachine);
			xw.WriteElementString("Source", m_sSourceMachine);
			xw.WriteElementString("Table", m_sTable);

			if (m_sField != null && m_sField.Length > 0)
			{
				xw.WriteElementString("SingleField", m_sField);
			}

			if (m_sFieldValue != null && m_sFieldValue.Length > 0)
			{
				xw.WriteElementString("SingleFieldValue", m_sFieldValue);
			}

			if (m_sCustomSqlStatement != null && m_sCustomSqlStatement.Length > 0)
			{
				xw.WriteElementString("CustomSqlStatement", m_sCustomSqlStatement);
			}

			xw.WriteElementString("LockOption", ((int) m_LockOption).ToString());

			xw.WriteStartElement("PKValues");
			// Each key becomes a Field element followed directly by its Value element, as flat
			// siblings. LoadSerialization relies on this pairing order to rebuild the dictionary.
			foreach (string sKey in m_PrimaryKeyValues.Keys)
			{
				xw.WriteElementString("Field", sKey);
				xw.WriteElementString("Value", m_PrimaryKeyValues[sKey]);
			}
			xw.WriteEndElement();

			if (m_sSerializedRecords != null && m_sSerializedRecords.Length > 0)
			{
				xw.WriteStartElement("SerializedRecords");
				// WriteRaw inserts the text unescaped, so the records appear as child XML elements
				// rather than as an escaped string.
				xw.WriteRaw(m_sSerializedRecords);
				xw.WriteEndElement();
			}

			xw.WriteEndElement();

			// Flush before rewinding, otherwise buffered output would be missing from the string
			// that is read back.
			xw.Flush();
			ms.Position = 0;

			string str = new StreamReader(ms).ReadToEnd();

			ms.Close();

			return str;
		}

		/// <summary>
		/// Overwrites this instance from a SyncData fragment. An absent element leaves the existing
		/// field value untouched, except the primary-key dictionary, which is always reset first.
		/// </summary>
		public void LoadSerialization(string xml)
		{
			m_PrimaryKeyValues = new System.Collections.Generic.Dictionary<string, string>();

			XmlDocument xd = new XmlDocument();
			xd.LoadXml(xml);

			XmlNode xn = xd.SelectSingleNode("SyncData/Type");
			if (xn != null)
			{
				// Convert.ToInt32 throws on non-numeric text. The cast accepts any integer, even
				// one that is not a defined SyncType.
				m_SyncType = (SyncType) Convert.ToInt32(xn.InnerText);
			}

			xn = xd.SelectSingleNode("SyncData/Destination");
			if (xn != null)
			{
				m_sDestinationMachine = xn.InnerText;
			}

			xn = xd.SelectSingleNode("SyncData/Source");
			if (xn != null)
			{
				m_sSourceMachine = xn.InnerText;
			}

			xn = xd.SelectSingleNode("SyncData/Table");
			if (xn != null)
			{
				m_sTable = xn.InnerText;
			}

			xn = xd.SelectSingleNode("SyncData/SingleField");
			if (xn != null)
			{
				m_sField = xn.InnerText;
			}

			xn = xd.SelectSingleNode("SyncData/SingleFieldValue");
			if (xn != null)
			{
				m_sFieldValue = xn.InnerText;
			}

			xn = xd.SelectSingleNode("SyncData/CustomSqlStatement");
			if (xn != null)
			{
				m_sCustomSqlStatement = xn.InnerText;
			}

			xn = xd.SelectSingleNode("SyncData/LockOption");
			if (xn != null)
			{
				m_LockOption = (LockOptions) Convert.ToInt32(xn.InnerText);
			}

			XmlNodeList xl = xd.SelectNodes("SyncData/PKValues/Field");
			XmlNode xnf, xnv;
			foreach (XmlNode xn1 in xl)
			{
				xnf = xn1;
				// Pairs each Field with the first Value sibling after it. A Field with no
				// following Value is skipped, and a repeated field name throws from
				// Dictionary.Add.
				xnv = xn1.SelectSingleNode("following-sibling::Value[1]");

				if (xnf != null && xnv != null)
				{
					m_PrimaryKeyValues.Add(xnf.InnerText, xnv.InnerText);
				}
			}

			xn = xd.SelectSingleNode("SyncData/SerializedRecords");
			if (xn != null)
			{
				// InnerXml keeps the markup that Serialize wrote raw, so the records survive the
				// round trip as XML.
				m_sSerializedRecords = xn.InnerXml;
			}
		}
	}

	/// <summary>
	/// Holds exactly one remoting endpoint, chosen by server type, and uses its connection string
	/// and config for all queue access.
	/// </summary>
	public class SyncQueueProcessing
	{
		private RemotingServerType m_oServerType;
		private RemotingServer m_oRemotingServer;
		private RemotingClient m_oRemotingClient;
		/// <summary>
		/// Whichever of the server or client was created. Database and messaging calls go through
		/// this interface, so the rest of the class does not depend on the role.
		/// </summary>
		private IRemotingObject m_oRemotingObject;

		/// <summary>
		/// Re-raises progress from DataTransferHelper while incoming records are saved.
		/// </summary>
		public event SerializationProgress OnSaveSerializationProgress;



		public SyncQueueProcessing(RemotingServerType servertype, string InstallPath)
		{
			m_oServerType = servertype;

			// Any type other than Server, including NotSet, creates a client.
			if (servertype == RemotingServerType.Server)
			{
				m_oRemotingServer = new RemotingServer(InstallPath);
				m_oRemotingObject = m_oRemotingServer;
			}
			else
			{
				m_oRemotingClient = new RemotingClient(InstallPath);
				m_oRemotingObject = m_oRemotingClient;
			}

			// Subscribing here means EventData messages from the other side are re-queued as
			// incoming work.
			m_oRemotingObject.OnMessageReceived += m_oRemotingObject_OnMessageReceived;
		}

		public SyncQueueProcessing(RemotingServerType servertype)
		{
			m_oServerType = servertype;

			if (servertype == RemotingServerType.Server)
			{
				m_oRemotingServer = new RemotingServer();
				m_oRemotingObject = m_oRemotingServer;
			}
			else
			{
				m_oRemotingClient = new RemotingClient();
				m_oRemotingObject = m_oRemotingClient;
			}
			m_oRemotingObject.OnMessageReceived += m_oRemotingObject_OnMessageReceived;
		}

		~SyncQueueProcessing()
		{
			m_oRemotingObject.OnMessageReceived -= m_oRemotingObject_OnMessageReceived;
		}

		/// <summary>
		/// Null when this instance was built as a client.
		/// </summary>
		public RemotingServer RemotingServerObject
		{
			get { return m_oRemotingServer; }
		}

		/// <summary>
		/// Null when this instance was built as a server.
		/// </summary>
		public RemotingClient RemotingClientObject
		{
			get { return m_oRemotingClient; }
		}

		public IRemotingObject RemotingObject
		{
			get { return m_oRemotingObject; }
		}

		/// <summary>
		/// Opens its own connection for the static AddToQueue and closes it afterwards. Failures,
		/// including the not-exactly-one-row error, are logged through the config instead of
		/// thrown.
		/// </summary>
		public void AddToQueue(AddToSyncQueueArgs args)
		{
			SqlConnection oFENMEROConnection = null;
			try
			{
				oFENMEROConnection = new SqlConnection(m_oRemotingObject.ConnectionString);
				oFENMEROConnection.Open();

				AddToQueue(args, oFENMEROConnection);
			}
			catch (Exception ex)
			{
				m_oRemotingObject.Config.LogError(ex.Message + Environment.NewLine + ex.StackTrace);
			}
			finally
			{
				if (oFENMEROConnection != null)
				{
					oFENMEROConnection.Close();
					oFENMEROConnection = null;
				}
			}
		}

		/// <summary>
		/// Queues a Normal outgoing sync of one record identified by a single key field. It uses
		/// the caller's open connection, and errors propagate to the caller.
		/// </summary>
		public static void SyncDataOutgoing(string SourceMachineID, string TargetMachineID, string TableName,
			string PrimaryKeyField, string PrimaryKeyValue, SqlConnection oFENMEROConnection, LockOptions lockOption)
		{
			AddToSyncQueueArgs args = new AddToSyncQueueArgs();
			args.DestinationMachine = TargetMachineID;
			args.SourceMachine = SourceMachineID;
			args.SyncDirection = SyncDirection.Outgoing;
			args.SyncType = SyncType.Normal;
			args.Table = TableName;
			args.AddPrimaryKeyValue(PrimaryKeyField, PrimaryKeyValue);
			args.LockOption = lockOption;

			AddToQueue(args, oFENMEROConnection);
		}

		/// <summary>
		/// The field name and value travel in SyncData. No lock option is set, so it stays
		/// NoChange.
		/// </summary>
		public static void SyncSingleFieldOutgoing(string SourceMachineID, string TargetMachineID, string TableName,
			string PrimaryKeyField, string PrimaryKeyValue, string TargetField, string TargetFieldValue,
			SqlConnection oFENMEROConnection)
		{
			AddToSyncQueueArgs args = new AddToSyncQueueArgs();
			args.DestinationMachine = TargetMachineID;
			args.SourceMachine = SourceMachineID;
			args.SyncDirection = SyncDirection.Outgoing;
			args.SyncType = SyncType.SingleField;
			args.SingleFieldName = TargetField;
			args.SingleFieldValue = TargetFieldValue;
			args.Table = TableName;
			args.AddPrimaryKeyValue(PrimaryKeyField, PrimaryKeyValue);

			AddToQueue(args, oFENMEROConnection);
		}

		public static void SyncSingleRecordOutgoing(string SourceMachineID, string TargetMachineID, string TableName,
			string PrimaryKeyField, string PrimaryKeyValue, SqlConnection oFENMEROConnection, LockOptions lockOption)
		{
			AddToSyncQueueArgs args = new AddToSyncQueueArgs();
			args.DestinationMachine = TargetMachineID;
			args.SourceMachine = SourceMachineID;
			args.SyncDirection = SyncDirection.Outgoing;
			args.SyncType = SyncType.SingleRecord;
			args.Table = TableName;
			args.AddPrimaryKeyValue(PrimaryKeyField, PrimaryKeyValue);
			args.LockOption = lockOption;

			AddToQueue(args, oFENMEROConnection);
		}

		/// <summary>
		/// ExecuteSql entries carry no table or primary key. Outgoing processing skips the table
		/// lookup for this type.
		/// </summary>
		public static void ExecuteCustomSqlStatement(string SourceMachineID, string TargetMachineID,
			string CustomSqlStatement, SqlConnection oFENMEROConnection)
		{
			AddToSyncQueueArgs args = new AddToSyncQueueArgs();
			args.DestinationMachine = TargetMachineID;
			args.SourceMachine = SourceMachineID;
			args.SyncDirection = SyncDirection.Outgoing;
			args.SyncType = SyncType.ExecuteSql;
			args.CustomSqlStatement = CustomSqlStatement;

			AddToQueue(args, oFENMEROConnection);
		}

		public static void AddToQueue(AddToSyncQueueArgs args, SqlConnection oFENMEROConnection)
		{
			SqlCommand cmdAddSyncQueue = new SqlCommand("MultiSiteAddSyncQueue", oFENMEROConnection);
			// 540 seconds, that is nine minutes.
			cmdAddSyncQueue.CommandTimeout = 540;
			cmdAddSyncQueue.CommandType = CommandType.StoredProcedure;

			cmdAddSyncQueue.Parameters.Add("@SyncType", SqlDbType.TinyInt).Value = (int) args.SyncType;
			cmdAddSyncQueue.Parameters.Add("@DestinationMachine", SqlDbType.VarChar).Value = args.DestinationMachine;
			cmdAddSyncQueue.Parameters.Add("@SourceMachine", SqlDbType.VarChar).Value = args.SourceMachine;
			// Bit parameter: Outgoing maps to 0 and Incoming to 1.
			cmdAddSyncQueue.Parameters.Add("@SyncDirection", SqlDbType.Bit).Value = (int) args.SyncDirection;
			// When there are no records, @SerializedRecords is left out of the call entirely.
			if (args.SerializedRecords != null)
			{
				cmdAddSyncQueue.Parameters.Add("@SerializedRecords", SqlDbType.Xml).Value = args.SerializedRecords;
			}

			args.SerializedRecords = null;
			cmdAddSyncQueue.Parameters.Add("@SyncData", SqlDbType.Xml).Value = args.Serialize();

			if (cmdAddSyncQueue.ExecuteNonQuery() != 1)
			{
				throw new Exception("Could not add to multi-site sync queue.");
			}
		}

		/// <summary>
		/// Records the outcome of one processed queue item. The transfer statement and any error
		/// text are passed through Zip.ZipData and sent as image parameters. A null ErrorText
		/// leaves out that parameter. Errors are logged, not thrown.
		/// </summary>
		public void AddToQueueHistory(int SyncQueueID, bool Success, string TransferStatement, string ErrorText)
		{
			SqlConnection oFENMEROConnection = null;
			try
			{
				oFENMEROConnection = new SqlConnection(m_oRemotingObject.ConnectionString);
				oFENMEROConnection.Open();

				SqlCommand cmdAddSyncQueueHistory = new SqlCommand("MultiSiteAddSyncQueueHistory", oFENMEROConnection);

				cmdAddSyncQueueHistory.CommandTimeout = 540;
				cmdAddSyncQueueHistory.CommandType = CommandType.StoredProcedure;

				cmdAddSyncQueueHistory.Parameters.Add("@SyncQueueID", SqlDbType.BigInt).Value = SyncQueueID;
				cmdAddSyncQueueHistory.Parameters.Add("@TransferStatementComp", SqlDbType.Image).Value = Zip.ZipData(
					TransferStatement, "");
				cmdAddSyncQueueHistory.Parameters.Add("@Success", SqlDbType.Bit).Value = Success;
				if (ErrorText != null)
				{
					cmdAddSyncQueueHistory.Parameters.Add("@ErrorTextComp", SqlDbType.Image).Value = Zip.ZipData(
						ErrorText, "");
				}

				if (cmdAddSyncQueueHistory.ExecuteNonQuery() != 1)
				{
					throw new Exception("Could not add to multi-site sync queue history.");
				}
			}
			catch (Exception ex)
			{
				m_oRemotingObject.Config.LogError(ex.Message + Environment.NewLine + ex.StackTrace);
			}
			finally
			{
				if (oFENMEROConnection != null)
				{
					oFENMEROConnection.Close();
					oFENMEROConnection = null;
				}
			}
		}

		/// <summary>
		/// -1 is not positive, so ProcessQueueItem sends DBNull instead of a specific queue ID.
		/// </summary>
		public void ProcessNextQueueItem()
		{
			ProcessQueueItem(-1);
		}

		/// <summary>
		/// Fetches queue data through MultiSiteGetSyncQueueItem and handles only the first row
		/// returned. Outgoing rows are expanded into record data and sent to the destination
		/// machine. Incoming rows are applied to the local database and their result is written to
		/// history. Only OutOfMemoryException is caught here; other exceptions propagate once the
		/// connection is closed.
		/// </summary>
		public void ProcessQueueItem(int SyncQueueID)
		{
			SqlConnection oFENMEROConnection = null;
			DataTable dt = new DataTable();
			try
			{
				oFENMEROConnection = new SqlConnection(m_oRemotingObject.ConnectionString);
				oFENMEROConnection.Open();

				SqlCommand cmdGetSyncQueue = new SqlCommand("MultiSiteGetSyncQueueItem", oFENMEROConnection);
				cmdGetSyncQueue.CommandTimeout = 540;
				cmdGetSyncQueue.CommandType = CommandType.StoredProcedure;
				SqlParameter oParam1 = null;
				oParam1 = cmdGetSyncQueue.Parameters.Add("@SyncQueueID", SqlDbType.BigInt);
				// Any ID of zero or less is treated as no specific item.
				if (SyncQueueID > 0)
				{
					oParam1.Value = SyncQueueID;
				}
				else
				{
					oParam1.Value = DBNull.Value;
				}

				SqlDataAdapter da = new SqlDataAdapter(cmdGetSyncQueue);
				dt = new DataTable();
				da.Fill(dt);

				if (dt != null && dt.Rows.Count > 0)
				{
					// Only row 0 is used, even if the procedure returns more.
					int iSyncDirection = Convert.ToInt32(dt.Rows[0]["SyncDirection"]);
					int iId = Convert.ToInt32(dt.Rows[0]["ID"]);
					if (iSyncDirection == (int) SyncDirection.Outgoing)
					{
						string sData = dt.Rows[0]["SyncData"].ToString();

						AddToSyncQueueArgs args = new AddToSyncQueueArgs();
						args.LoadSerialization(sData);

						// ExecuteSql has no table, so both lookups are skipped and
						// sPrimaryKeyValue stays null. For the other types, the primary-key lookup
						// throws if args holds no value under the table's PrimaryKey name.
						SyncTable st = args.SyncType == SyncType.ExecuteSql ? null : m_oRemotingObject.Config.SyncTables[args.Table];

						string sPrimaryKeyValue = args.SyncType == SyncType.ExecuteSql ? null : args.PrimaryKeyValues[st.PrimaryKey];

						DataTransferHelper dth = new DataTransferHelper(m_oRemotingObject.ConnectionString,
							m_oRemotingObject.Config);
						string sRecordData = null;
						switch (args.SyncType)
						{
							case SyncType.Normal:
								sRecordData = dth.GetRecordSerialization(args.Table, sPrimaryKeyValue, args.LockOption);
								break;
							case SyncType.SingleRecord:
								sRecordData = dth.GetRecordSerializationSingle(args.Table, sPrimaryKeyValue,
									args.LockOption);
								break;
							case SyncType.SingleField:
								sRecordData = dth.GetRecordSerializationSingleField(args.Table, sPrimaryKeyValue,
									args.SingleFieldName, args.SingleFieldValue);
								break;
							// A delete serializes only the primary-key field, with a null value.
							case SyncType.DeleteSingleRecord:
								sRecordData = dth.GetRecordSerializationSingleField(args.Table, sPrimaryKeyValue,
									st.PrimaryKey, null);
								break;
							// No records are sent; the receiver runs CustomSqlStatement from
							// SyncData.
							case SyncType.ExecuteSql:
								break;
						}

						args.SerializedRecords = sRecordData;
						args.SyncDirection = SyncDirection.Incoming;
						// Serialize places the records inside SyncData before zipping. The
						// password string must match the one GetUnZippedString uses on the
						// receiving side.
						byte[] bs = DataTransferHelper.GetZippedString(args.Serialize(), "ZIP_PASSWORD_PLACEHOLDER");
						string msg = "Syncing table = " + args.Table + "; ID = " + sPrimaryKeyValue + "; size " +
						             bs.Length + " bytes";
						// A readable Event message is sent first, for example "Syncing table =
						// Orders; ID = 42; size 1024 bytes". The EventData payload follows, and
						// only EventData is acted on by the receiving handler.
						m_oRemotingObject.SendMessageToClients(args.DestinationMachine, CommArgs.MessageTypeEnum.Event, msg);
						m_oRemotingObject.SendMessageToClients(args.DestinationMachine, CommArgs.MessageTypeEnum.EventData, bs);
					}
					else
					{
						DataTransferHelper dth = new DataTransferHelper(m_oRemotingObject.ConnectionString,
							m_oRemotingObject.Config);
						// Save progress is forwarded through OnSaveSerializationProgress and
						// unhooked at the end of this branch.
						dth.OnSaveSerializationProgress += dth_OnSaveSerializationProgress;
						string sData = dt.Rows[0]["SyncData"].ToString();
						AddToSyncQueueArgs args = new AddToSyncQueueArgs();
						args.LoadSerialization(sData);

						// The row's SyncType column decides the action, not the Type inside
						// SyncData. A null column defaults to Normal.
						SyncType iSyncType = SyncType.Normal;
						if (dt.Rows[0]["SyncType"] != DBNull.Value)
						{
							iSyncType = (SyncType) Convert.ToInt32(dt.Rows[0]["SyncType"].ToString());
						}

						string sRecords = null;
						// Records come from the separate SerializedRecords column, which
						// AddToQueue filled from its xml parameter.
						if (dt.Rows[0]["SerializedRecords"] != DBNull.Value)
						{
							sRecords = dt.Rows[0]["SerializedRecords"].ToString();
						}

						string sTransferStmt = null;
						string sError = null;
						bool bResult = false;
						switch (iSyncType)
						{
							case SyncType.Normal:
								bResult = dth.SaveSerialization(sRecords, args.LockOption, ref sTransferStmt, ref sError);
								break;
							case SyncType.SingleRecord:
								bResult = dth.SaveSerialization(sRecords, args.LockOption, ref sTransferStmt, ref sError);
								break;
							case SyncType.SingleField:
								// Single-field updates never change the lock state.
								bResult = dth.SaveSerialization(sRecords, LockOptions.NoChange, ref sTransferStmt, ref sError);
								break;
							case SyncType.DeleteSingleRecord:
								bResult = dth.DeleteRecord(sRecords, ref sTransferStmt, ref sError);
								break;
							case SyncType.ExecuteSql:
								bResult = dth.ExecuteSql(args.CustomSqlStatement, ref sTransferStmt, ref sError);
								break;
						}

						// A failure stores the error text. Success passes null, so the history
						// error parameter is left out.
						if (!bResult)
						{
							AddToQueueHistory(iId, false, sTransferStmt, sError);
						}
						else
						{
							AddToQueueHistory(iId, true, sTransferStmt, null);
						}

						dth.OnSaveSerializationProgress -= dth_OnSaveSerializationProgress;
					}
				}
			}
			catch (OutOfMemoryException)
			{
			}
			finally
			{
				if (oFENMEROConnection != null)
				{
					oFENMEROConnection.Close();
					oFENMEROConnection = null;
				}
			}
		}

		private void dth_OnSaveSerializationProgress(float Progress)
		{
			if (OnSaveSerializationProgress != null)
			{
				OnSaveSerializationProgress(Progress);
			}
		}

		/// <summary>
		/// EventData bytes are unzipped and parsed, then marked Incoming with the sender as source
		/// and "server" as destination. They are queued through the instance AddToQueue, which
		/// moves the parsed records into their own column. Other message types are ignored.
		/// </summary>
		private void m_oRemotingObject_OnMessageReceived(CommArgs e)
		{
			if (e.MessageType == CommArgs.MessageTypeEnum.EventData)
			{
				string sSerializedString = DataTransferHelper.GetUnZippedString(e.ByteArray, "ZIP_PASSWORD_PLACEHOLDER");

				AddToSyncQueueArgs args = new AddToSyncQueueArgs();
				args.LoadSerialization(sSerializedString);
				args.SyncDirection = SyncDirection.Incoming;
				args.SourceMachine = e.SenderID;
				args.DestinationMachine = "server";

				AddToQueue(args);
			}
		}
	}
}
