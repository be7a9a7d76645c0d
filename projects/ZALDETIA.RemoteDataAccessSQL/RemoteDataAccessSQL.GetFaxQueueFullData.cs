/*
 * Reads fax queue entries, limited quote summaries, and quote and line-item history from SQL
 * Server, and maps the rows into the data layer's objects. Each public method passes
 * use_connection a delegate that takes a SqlConnection and returns the result object. Inside, a
 * command is built either as concatenated SQL text or as a stored procedure call, and a reader
 * loop copies the columns. Optional columns are checked for DBNull, while required ones are cast
 * directly. Compressed columns, such as fax data and history detail, are expanded with Zip.
 * Secondary fax data and quote children are fetched only after the main reader is closed.
 */
using System;
using System.Data;
using System.Text;
using System.Timers;
using System.Data.SqlTypes;
using System.Xml.Serialization;
using System.Data.SqlClient;
using ZALDETIA.IDataAccess;
using ZALDETIA.RemoteDataAccessSQL.WebReference;
using ZALDETIA.ExtendedWebClient;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using UnitConfigurationDataAccess;
using ResourceSchedulingDataAccess;
using StockUnitDataAccess;
// VERSION: [3046.0.0.0]

namespace ZALDETIA.RemoteDataAccessSQL 
{
	///<summary>
	///
	/// The RemoteDataAccessSQL layer handles all non-machine data requests.  It handles
	/// security checking and deals
	/// with SQL server connections and ISAPi based communications.  This class is 
	/// very important to fax, emailing and help systems operations.  If it is
	/// desired to store data on an intermediate database, such as SQL, this is the
	/// class that would handle all of the storage and retrieval of common application
	/// data.
	///
	///</summary>
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL 
	{				
		#region QueueFax
		
		/// <summary>
		/// Returns full data on the requested fax queue data id.  All data in this fax is returned.
		/// </summary>
		/// <param name="IncludeFaxData">boolean indicating whether fax data is to be returned or not
		/// null when not returned, should always be returned on a fax dispatch but 
		/// should not be on system checks for number of faxs queued.
		/// </param>
		/// <param name="ID">fax queue to return</param>
		/// <returns>FaxQueueData item</returns>
		public override FaxQueueData GetFaxQueueFullData( bool IncludeFaxData, Guid ID ) 
		{						
			// Selects one FaxQueue row by its ID. If several rows were returned, the last one read
			// would win. If none match, the new FaxQueueData is returned unfilled, and the
			// secondary lookup still runs with its ID property.
			return use_connection( delegate( SqlConnection conn )
			{
				FaxQueueData item = new FaxQueueData();

				StringBuilder strSQL = new StringBuilder();							
				
				strSQL.Append( "SELECT ID,ParentID,ParentIDType," );
				// FaxData is selected only when requested. The read at the top of the loop uses
				// the same flag, because the reader indexer throws for a column that is not in the
				// result.
				if( IncludeFaxData )
				{
					strSQL.Append( "FaxData," );
				}
				
				strSQL.Append("FaxDataType,FaxSource,FaxStatus,QueueDate,SentDate,ErrorMessage,SubmitterUserID,IntegrationID,FaxNumber,EmailAddress,TryCount,Locked,Header,FileName,EmailAddressFrom,FaxNumberFrom,HoldDate FROM FaxQueue WHERE ID='"); 
				strSQL.Append( ID.ToString() );							
				strSQL.Append("'");
				
				using(SqlCommand cmd = new SqlCommand(strSQL.ToString(), conn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.Text;
				
					using(SqlDataReader rd = cmd.ExecuteReader())
					{
						while(rd.Read())
						{
							if( IncludeFaxData )
							{
								// The stored fax content is compressed and is expanded into bytes
								// here.
								item.FaxData = Zip.UnZipDataByte( (byte[])rd["FaxData"] );
							}

							item.ID = (Guid)rd["ID"];
							if (rd["ParentID"] != DBNull.Value)
								item.ParentID = (Guid)rd["ParentID"];

							if (rd["ParentIDType"] != DBNull.Value)
								item.FaxDataParentIDType = (FaxDataParentIDTypes)((int)rd["ParentIDType"]);

							// These enum columns are unboxed as int before the enum conversion, so
							// they must be SQL int columns. Any other integer type throws
							// InvalidCastException.
							item.FaxDataType = (FaxDataTypes)((int)rd["FaxDataType"]);
							item.FaxDataSource = (FaxDataSources)((int)rd["FaxSource"]);
							item.FaxStatus = (FaxStatuses)((int)rd["FaxStatus"]);
							item.QueueDate = (DateTime)rd["QueueDate"];
							item.SubmitterUserID = (Guid)rd["SubmitterUserID"];
							item.TryCount = (int)rd["TryCount"];

							if (rd["Header"] != DBNull.Value)
								item.Header = (string)rd["Header"];

							if (rd["SentDate"] != DBNull.Value)
								item.SentDate = (DateTime)rd["SentDate"];
							if (rd["ErrorMessage"] != DBNull.Value)
								item.ErrorMessage = (string)rd["ErrorMessage"];
							if (rd["IntegrationID"] != DBNull.Value)
								item.IntegrationID = Convert.ToString( rd["IntegrationID"] );
							if (rd["FaxNumber"] != DBNull.Value)
								item.FaxNumber = (string)rd["FaxNumber"];
							if (rd["EmailAddress"] != DBNull.Value)
								item.Email = (string)rd["EmailAddress"];
							if (rd["EmailAddressFrom"] != DBNull.Value)
								item.EmailAddressFrom = (string)rd["EmailAddressFrom"];
							if (rd["FaxNumberFrom"] != DBNull.Value)
								item.FaxNumberFrom = (string)rd["FaxNumberFrom"];
						}
					}
				}
				
				// get secondary information
				item.FaxQueueSecondaryList = GetFaxQueueSecondary( item.ID, conn );
				// The secondary list was attached above, over the same connection, after the
				// reader had been disposed.
				return item;
			});
		}

		
		#endregion
		#region GetDispatchStatusFaxList
		
		/// <summary>
		/// Gets the faxes with specified status
		/// </summary>
		/// <param name="ParentID">Id of parent for this fax, typically the QuoteID of the quote</param>
		/// <param name="status">desired status in enumeration of FaxStatuses</param>
		/// <returns>FaxQueueDataList where the status matches the requested status</returns>
		public override FaxQueueDataList GetFaxQueueStatusList( Guid ParentID, FaxStatuses status ) 
		{			
			// Lists received faxes with the given status. Both branches pin FaxSource to the
			// Received value and embed numeric enum values in the SQL text; if status converts to
			// 3, for example, the text ends "and FaxStatus = 3".
			return use_connection( delegate( SqlConnection conn )
			{
				FaxQueueDataList list = new FaxQueueDataList();

                string sql;
                // Guid.Empty means no parent filter, so matching faxes of every parent are
                // returned.
                if (ParentID != Guid.Empty )
                {
                    sql =
                        "Select ID, ParentID, ParentIDType, FaxDataType, " +
                        "FaxSource, FaxStatus, QueueDate, SentDate, "+
                        "ErrorMessage, SubmitterUserID, IntegrationID, " +
                        "FaxNumber, EmailAddress, TryCount, Locked, " +
                        "header, FaxNumberFrom, EmailAddressFrom " +
                        "from FaxQueue where " +
                        "ParentID = '" + ParentID.ToString() + "' " +
                        "and FaxSource = " + Convert.ToInt32( FaxDataSources.Received ).ToString() + " " +
                        "and FaxStatus = " + Convert.ToInt32( status ).ToString();
                }
                else
                {
                    sql =
                        "Select ID, ParentID, ParentIDType, FaxDataType, " +
                        "FaxSource, FaxStatus, QueueDate, SentDate, "+
                        "ErrorMessage, SubmitterUserID, IntegrationID, " +
                        "FaxNumber, EmailAddress, TryCount, Locked, " +
                        "header, FaxNumberFrom, EmailAddressFrom " +
                        "from FaxQueue where " +
                        "FaxSource = " + Convert.ToInt32( FaxDataSources.Received ).ToString() + " " +
                        "and FaxStatus = " + Convert.ToInt32( status ).ToString();
                }

				using(SqlCommand cmd = new SqlCommand( sql, conn ))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.Text;

					using(SqlDataReader rd = cmd.ExecuteReader())
					{
						while(rd.Read())
						{
							FaxQueueData item = new FaxQueueData();

							item.ID = (Guid)rd["ID"];
							if (rd["ParentID"] != DBNull.Value)
								item.ParentID = (Guid)rd["ParentID"];

							if (rd["ParentIDType"] != DBNull.Value)
								item.FaxDataParentIDType = (FaxDataParentIDTypes)((int)rd["ParentIDType"]);

							item.FaxDataType = (FaxDataTypes)((int)rd["FaxDataType"]);
							item.FaxDataSource = (FaxDataSources)((int)rd["FaxSource"]);
							item.FaxStatus = (FaxStatuses)((int)rd["FaxStatus"]);
							item.QueueDate = (DateTime)rd["QueueDate"];
							item.SubmitterUserID = (Guid)rd["SubmitterUserID"];
							item.TryCount = (int)rd["TryCount"];

							if (rd["Header"] != DBNull.Value)
								item.Header = (string)rd["Header"];

							if (rd["SentDate"] != DBNull.Value)
								item.SentDate = (DateTime)rd["SentDate"];
							if (rd["ErrorMessage"] != DBNull.Value)
								item.ErrorMessage = (string)rd["ErrorMessage"];
							if (rd["IntegrationID"] != DBNull.Value)
								item.IntegrationID = Convert.ToString( rd["IntegrationID"] );
							if (rd["FaxNumber"] != DBNull.Value)
								item.FaxNumber = (string)rd["FaxNumber"];
							if (rd["EmailAddress"] != DBNull.Value)
								item.Email = (string)rd["EmailAddress"];
							if (rd["FaxNumberFrom"] != DBNull.Value)
								item.FaxNumberFrom = (string)rd["FaxNumberFrom"];
							if (rd["EmailAddressFrom"] != DBNull.Value)
								item.EmailAddressFrom = (string)rd["EmailAddressFrom"];

							list.Add( item );
						}
					}
				}

				// get the secondary lists
				foreach( FaxQueueData queuedFax in list )
				{
					// One secondary query runs per fax, after the reader is closed, because conn
					// can carry only one open reader at a time.
					queuedFax.FaxQueueSecondaryList = GetFaxQueueSecondary( queuedFax.ID, conn );
				}			

				return list;
			});
		}
		
		#endregion
		#region GetLimitedInfoList
		/// <summary>
		/// Returns quote summaries for a caller-supplied FROM/WHERE/ORDER tail. MaxCount below zero
		/// omits TOP, while 0 gives TOP 0 and so no rows. With MaxCount 50 the text begins "SELECT
		/// TOP 50 Quotes.QuoteID, ...".
		/// </summary>
		public override QuoteLimitedInfoList GetLimitedInfoList( int MaxCount, string FromWhereOrder )
		{
			return use_connection( delegate( SqlConnection conn )
			{
				QuoteLimitedInfoList results = new QuoteLimitedInfoList();

				string sqlSelect = "SELECT " + (MaxCount < 0 ? "" : "TOP " + MaxCount.ToString() );

				// The column list is qualified with Quotes, and FromWhereOrder is appended
				// directly after it. The tail must therefore start with a FROM clause that names
				// the Quotes table.
				string sqlFromWhereOrder =
					" Quotes.QuoteID, Quotes.QuoteName, Quotes.ProjectName, Quotes.status, Quotes.quotelocation, " +
					"Quotes.quotenumber, Quotes.errorstatus, Quotes.FlagStatus, Quotes.readonly, Quotes.HasNoManufacturerLines, Quotes.HasLinesThatHaveNotBeenOrdered, Quotes.IsInvoiced, " +
					"Quotes.ChildType, Quotes.EarliestLRD, Quotes.AllLinesPastLRD, Quotes.ManufacturingStatus, Quotes.PONumber, Quotes.CreationDate, Quotes.QuoteType, Quotes.TotalDealerPrice, Quotes.TotalTwoStepPrice, Quotes.TotalCustomerPrice, ";

				// MAX(1) yields 1 when any QuotesToQuotes link lists the quote as parent, and NULL
				// otherwise. A NULL leaves HasChildQuotes at its default.
				sqlFromWhereOrder +=
					"HasChildQuotes = (SELECT MAX(1) FROM QuotesToQuotes WITH (NOLOCK) WHERE QuotesToQuotes.ParentQuoteID = Quotes.QuoteID) ";
	    
				sqlFromWhereOrder +=
					", Quotes.Opportunity ";

				using( SqlCommand cmd = new SqlCommand( sqlSelect + sqlFromWhereOrder + FromWhereOrder, conn ) )

				using( SqlDataReader reader = cmd.ExecuteReader() )
				{
					while( reader.Read() )
					{
						QuoteLimitedInfo item = new QuoteLimitedInfo();

						item.QuoteID = (Guid)reader["QuoteID"];
						// Status and QuoteLocation are unboxed straight to the enum types, so the
						// column's boxed type must match each enum's underlying type. The names
						// differ in case from the SELECT list, and the reader's name lookup falls
						// back to a case-insensitive match.
						item.Status = (QuoteStatus)reader["Status"];
						item.Location = (QuoteLocations)reader["QuoteLocation"];

						if( reader["QuoteName"] != DBNull.Value ) {
							item.QuoteName = (string) reader["QuoteName"];
						}

						if( reader["ProjectName"] != DBNull.Value ) {
							item.ProjectName = (string) reader["ProjectName"];
						}

						if( reader["QuoteNumber"] != DBNull.Value ) {
							item.QuoteNumber = (string) reader["QuoteNumber"];
						}

						if( reader["ErrorStatus"] != DBNull.Value )
						{
							item.QuoteError = (QuoteErrors)Convert.ToInt16(reader["ErrorStatus"]);
						}

						if( reader["FlagStatus"] != DBNull.Value ) {
							item.QuoteFlag = (QuoteFlags)Convert.ToInt32(reader["FlagStatus"]);
						}

						if( reader["ReadOnly"] != DBNull.Value )
						{
							// ReadOnly is unboxed as int before conversion, whereas the other flag
							// columns go through Convert and accept any convertible type.
							item.ReadOnly = Convert.ToBoolean( (int) reader["ReadOnly"] );
						}

						if( reader["HasLinesThatHaveNotBeenOrdered"] != DBNull.Value )
						{
							item.HasLinesThatHaveNotBeenOrdered = Convert.ToBoolean( reader["HasLinesThatHaveNotBeenOrdered"] );
						}

						if( reader["HasNoManufacturerLines"] != DBNull.Value ) {
							item.HasNoManufacturerLines = Convert.ToBoolean( reader["HasNoManufacturerLines"] );
						}

						if( reader["ChildType"] != DBNull.Value ) {
							item.ChildType = (ChildQuoteTypes)Convert.ToInt32( reader["ChildType"] );
						}

						if( reader["IsInvoiced"] != DBNull.Value ) {
							item.Invoiced = Convert.ToBoolean( Convert.ToInt32( reader["IsInvoiced"] ) );
						}

						if( reader["EarliestLRD"] != DBNull.Value )
						{
							item.EarliestLRD = Convert.ToDateTime( reader["EarliestLRD"] );
						}

						if( reader["AllLinesPastLRD"] != DBNull.Value )
						{
							item.AllLinesPastLRD = Convert.ToBoolean( reader["AllLinesPastLRD"] );
						}					

						if( reader["HasChildQuotes"] != DBNull.Value )
						{
							item.HasChildQuotes = Convert.ToBoolean( reader["HasChildQuotes"] );
						}

						if( reader["ManufacturingStatus"] != DBNull.Value )
						{
							item.ManufacturingStatus = (ScheduledStatus)Convert.ToInt32( reader["ManufacturingStatus"] );
						}

						if( reader["PONumber"] != DBNull.Value )
						{
							item.PONumber = (string)reader["PONumber"];
						}

						if( reader["CreationDate"] != DBNull.Value )
						{
							item.CreationDate = Convert.ToDateTime( reader["CreationDate"] );
						}

						if( reader["QuoteType"] != DBNull.Value )
						{
							item.QuoteType = (QuoteTypes)Convert.ToInt32( reader["QuoteType"] );

						}

						if( reader["TotalDealerPrice"] != DBNull.Value )
						{
							item.TotalDealerPrice = Convert.ToDouble( reader["TotalDealerPrice"] );
						}

						if( reader["TotalTwoStepPrice"] != DBNull.Value )
						{
							item.TotalTwoStepPrice = Convert.ToDouble( reader["TotalTwoStepPrice"] );
						}

						if( reader["TotalCustomerPrice"] != DBNull.Value )
						{
							item.TotalCustomerPrice = Convert.ToDouble( reader["TotalCustomerPrice"] );
						}

						if( reader["Opportunity"] != DBNull.Value ) {
							item.OpportunityID = (string)reader["Opportunity"];
						}

						results.Add( item );
					}
				}

				return results;
			});
		}
		#endregion
		#region GetQuoteLimitedInfo
		/// <summary>
		/// Loads one quote's summary by ID and optionally its children. The query runs under
		/// m_oLockObject, so instances sharing that object serialize these reads. The lock does not
		/// cover the children lookup.
		/// </summary>
		public override QuoteLimitedInfo GetQuoteLimitedInfo( bool AddQuoteChildren, Guid QuoteID )
		{
			return use_connection( delegate( SqlConnection conn )
			{
				QuoteLimitedInfo item = new QuoteLimitedInfo();			

				bool bFoundQuote = false;

				lock(m_oLockObject)
				{
					string sqlCmd =
						"Select QuoteID, QuoteName, ProjectName, status, quotelocation, quotenumber, errorstatus, readonly, ManufacturingStatus, " +
						"PONumber, CreationDate, QuoteType, TotalDealerPrice, TotalTwoStepPrice, TotalCustomerPrice, " +
						"Opportunity, " +
						"haschildquotes = (SELECT MAX(1) FROM QuotesToQuotes WITH (NOLOCK) WHERE QuotesToQuotes.ParentQuoteID = Quotes.QuoteID) " +
						"from Quotes where QuoteID = '" + QuoteID.ToString() +"' order by ProjectName";
					
					using(SqlCommand cmd = new SqlCommand( sqlCmd, conn ))
					{
						cmd.CommandTimeout = CommandTimeOut;
						cmd.CommandType = CommandType.Text;
						
						// Status is preset to Rejected, so a QuoteID with no row comes back marked
						// Rejected and without children.
						item.Status = QuoteStatus.Rejected;

						using(SqlDataReader rd = cmd.ExecuteReader())
						{
							while(rd.Read())
							{
								bFoundQuote = true;
								item.QuoteID = (Guid)rd["QuoteID"];

								if( rd["QuoteName"] != DBNull.Value )
								{
									item.QuoteName = (string)rd["QuoteName"];
								}

								if( rd["ProjectName"] != DBNull.Value )
								{
									item.ProjectName = (string)rd["ProjectName"];
								}

								if( rd["QuoteNumber"] != DBNull.Value )
								{
									item.QuoteNumber = (string)rd["QuoteNumber"];
								}

								if( rd["ErrorStatus"] != DBNull.Value )
								{
									item.QuoteError = (QuoteErrors)Convert.ToInt16(rd["ErrorStatus"]);
								}

								if( rd["ReadOnly"] != DBNull.Value )
								{
									item.ReadOnly = Convert.ToBoolean( (int) rd["ReadOnly"] );
								}
								item.Status = (QuoteStatus)rd["Status"];
								item.Location = (QuoteLocations)rd["QuoteLocation"];
								if( rd["HasChildQuotes"] != DBNull.Value )
								{
									item.HasChildQuotes = Convert.ToBoolean( rd["HasChildQuotes"] );
								}
								if( rd["ManufacturingStatus"] != DBNull.Value )
								{
									item.ManufacturingStatus = (ScheduledStatus)Convert.ToInt32( rd["ManufacturingStatus"] );
								}

								if( rd["PONumber"] != DBNull.Value )
								{
									item.PONumber = (string)rd["PONumber"];
								}

								if( rd["CreationDate"] != DBNull.Value )
								{
									item.CreationDate = Convert.ToDateTime( rd["CreationDate"] );
								}

								if( rd["QuoteType"] != DBNull.Value )
								{
									item.QuoteType = (QuoteTypes)Convert.ToInt32( rd["QuoteType"] );

								}

								if( rd["TotalDealerPrice"] != DBNull.Value )
								{
									item.TotalDealerPrice = Convert.ToDouble( rd["TotalDealerPrice"] );
								}

								if( rd["TotalTwoStepPrice"] != DBNull.Value )
								{
									item.TotalTwoStepPrice = Convert.ToDouble( rd["TotalTwoStepPrice"] );
								}

								if( rd["TotalCustomerPrice"] != DBNull.Value )
								{
									item.TotalCustomerPrice = Convert.ToDouble( rd["TotalCustomerPrice"] );
								}
								if( rd["Opportunity"] != DBNull.Value ) {
									item.OpportunityID = (string)rd["Opportunity"];
								}
							}
						}
					}
				}

				// Children are fetched only for a quote that was found, when the caller asked for
				// them and the subquery reported at least one child link. GetQuoteChildren is
				// called without conn.
				if( bFoundQuote && AddQuoteChildren && item.HasChildQuotes )
				{
					item.Children = GetQuoteChildren( QuoteID );
				}

				return item;
			});
		}
		#endregion
		#region LoadQuoteHistory
		/// <summary>
		/// Runs the LoadQuoteHistory procedure and builds one HistoryEntry per row. EntryDate,
		/// HistoryAction, ID, MachineID and QuoteID are cast without a DBNull check, so they must
		/// always be present.
		/// </summary>
		public override HistoryEntryList LoadQuoteHistory( Guid QuoteID )
		{
            return use_connection( delegate( SqlConnection conn )
            {
				HistoryEntryList list = new HistoryEntryList();

				using( SqlCommand cmd = new SqlCommand( "LoadQuoteHistory", conn ) )
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;

					cmd.Parameters.AddWithValue( "@ID", QuoteID );

					using( SqlDataReader reader = cmd.ExecuteReader() )
					{
						while( reader.Read() )
						{
							HistoryEntry item = new HistoryEntry();

							item.EntryDate = (DateTime)reader["EntryDate"];
							item.HistoryAction = (HistoryAction)((int)reader["HistoryAction"]);
							item.ID = (Guid)reader["ID"];
							item.MachineID = (Guid)reader["MachineID"];
							item.QuoteID = (Guid)reader["QuoteID"];

							if (reader["UserName"] != DBNull.Value)
								item.UserName = (string)reader["UserName"];

							// Sequence was only added to QuoteHistory in Version 10.60.1
							if (reader["Sequence"] != DBNull.Value)
								item.Sequence = (int)reader["Sequence"];

							if (reader["Note"] != DBNull.Value)
								item.Note = (string)reader["Note"];
							if (reader["AdditionalDetail"] != DBNull.Value)
								item.AdditionalDetail = (string)reader["AdditionalDetail"];
							// QuoteStatus is unboxed straight to the enum, so its column type must
							// match the enum's underlying type.
							if (reader["QuoteStatus"] != DBNull.Value)
								item.Status = (QuoteStatus)reader["QuoteStatus"];

							// Load the history items from the zipped data
							if (reader["Data"] != DBNull.Value)
								item.HistoryEntryDetailHeaderList.LoadSerialization(Zip.UnZipData((byte[])reader["Data"]));

							list.Add(item);
						}
					}
				}

				return list;
			});
		}
		#endregion
		#region GetMasterLineItemHistory
		/// <summary>
		/// Returns master-number changes for one master line of a quote. Each entry is typed
		/// MasterLineItemChange, and only the old and new master numbers are read, with no minor
		/// numbers.
		/// </summary>
		public override HistoryEntryList GetMasterLineItemHistoryRecords( Guid quoteID, int majorNumber )
		{
			return use_connection( delegate( SqlConnection conn )
			{
				HistoryEntryList historyList = new HistoryEntryList();

				using( SqlCommand cmd = new SqlCommand( "GetLineItemMasterHistoryRecords", conn ) )
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;

					cmd.Parameters.AddWithValue( "@QuoteID", quoteID );
					cmd.Parameters.AddWithValue( "@MajorNumber", majorNumber );

					using(SqlDataReader reader = cmd.ExecuteReader( ))
					{
						while(reader.Read( ))
						{
							HistoryEntryLineItem item = new HistoryEntryLineItem( LineItemHistoryTypes.MasterLineItemChange );

							item.EntryDate = (DateTime)reader["EntryDate"];
							item.HistoryAction = (HistoryAction)((int)reader["HistoryAction"]);
							item.ID = (Guid)reader["ID"];
							item.MachineID = (Guid)reader["MachineID"];
							item.QuoteID = (Guid)reader["QuoteID"];

							if (reader["UserName"] != DBNull.Value)
								item.UserName = (string)reader["UserName"];

							item.LineItemID = (Guid)reader["LineItemID"];
							item.OldMasterNumber = (int)reader["OldMasterNumber"];
							item.NewMasterNumber = (int)reader["NewMasterNumber"];
							item.QuoteHistoryID = (Guid)reader["QuoteHistoryID"];

							// Sequence was only added to QuoteHistory in Version 10.60.1
							if (reader["Sequence"] != DBNull.Value)
								item.Sequence = (int)reader["Sequence"];
						
							// Load the history items from the zipped data
							if (reader["Data"] != DBNull.Value)
								item.HistoryEntryDetailHeaderList.LoadSerialization(Zip.UnZipData((byte[])reader["Data"]));

							// Load the note
							if (reader["Note"] != DBNull.Value)
								item.Note = reader["Note"].ToString();

							historyList.Add( item );
						}
					}
				}

				return historyList;
			});
		}
		#endregion
		#region GetLineItemHistory
		/// <summary>
		/// Gets all history records of a line item
		/// </summary>
		/// <param name="QuoteID">Quote ID</param>
		/// <param name="majorNumber">Line item Master number</param>
		/// <param name="minorNumber">Line item minor number</param>
		/// <returns>HistoryEntryList list of records overwriting master and minor numbers
		/// Warning! not permanent record, may be removed on committed quote!
		/// </returns>
		public override HistoryEntryList GetLineItemHistoryRecords( Guid QuoteID, int majorNumber, int minorNumber )
		{
			// Like the master history read, but it also filters by the minor number and records
			// old and new minor numbers. Each entry is typed LineItemChange, so callers can tell
			// these apart from master changes in a merged list.
			return use_connection( delegate( SqlConnection conn )
			{
				HistoryEntryList historyList = new HistoryEntryList();

				using( SqlCommand cmd = new SqlCommand( "GetLineItemHistoryRecords", conn ) )
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;

					cmd.Parameters.AddWithValue( "@QuoteID", QuoteID );
					cmd.Parameters.AddWithValue( "@MajorNumber", majorNumber );
					cmd.Parameters.AddWithValue( "@MinorNumber", minorNumber );

					using(SqlDataReader reader = cmd.ExecuteReader( ))
					{
						while(reader.Read( ))
						{
							HistoryEntryLineItem item = new HistoryEntryLineItem( LineItemHistoryTypes.LineItemChange );

							item.EntryDate = (DateTime)reader["EntryDate"];
							item.HistoryAction = (HistoryAction)((int)reader["HistoryAction"]);
							item.ID = (Guid)reader["ID"];
							item.MachineID = (Guid)reader["MachineID"];
							item.QuoteID = (Guid)reader["QuoteID"];

							if (reader["UserName"] != DBNull.Value)
								item.UserName = (string)reader["UserName"];

							item.LineItemID = (Guid)reader["LineItemID"];
							item.OldMasterNumber = (int)reader["OldMasterNumber"];
							item.OldMinorNumber = (int)reader["OldMinorNumber"];
							item.NewMasterNumber = (int)reader["NewMasterNumber"];
							item.NewMinorNumber = (int)reader["NewMinorNumber"];
							item.QuoteHistoryID = (Guid)reader["QuoteHistoryID"];

							// Sequence was only added to QuoteHistory in Version 10.60.1
							if (reader["Sequence"] != DBNull.Value)
								item.Sequence = (int)reader["Sequence"];
						
							// Load the history items from the zipped data
							if (reader["Data"] != DBNull.Value)
								item.HistoryEntryDetailHeaderList.LoadSerialization(Zip.UnZipData((byte[])reader["Data"]));

							// Load the note
							if (reader["Note"] != DBNull.Value)
								item.Note = (string)reader["Note"];

							historyList.Add( item );
						}
					}
				}

				return historyList;
			});
		}
		#endregion
	}
}
