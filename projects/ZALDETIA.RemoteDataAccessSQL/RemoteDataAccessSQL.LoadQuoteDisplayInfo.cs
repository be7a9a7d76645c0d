/*
 * Reads quote display rows, quote trees and two-step company data from SQL Server.
 * LoadQuoteDisplayInfo builds a SELECT whose extra columns and joins follow the display-field
 * metadata. It hands the single matching row to LoadProjectGridDisplayQuoteInfoReader and, when
 * asked, calls LoadQuoteDisplayInfoChildren, which looks up child IDs and calls back into
 * LoadQuoteDisplayInfo, so a quote's whole descendant tree comes back as one flat list.
 * BuildQuoteTree first climbs to the topmost ancestor with FindParentQuoteID on its open
 * connection, then reads that ancestor through a stored procedure. The company methods either open
 * their own connection or use one the caller passes in, and they dispose only connections they
 * opened themselves.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using TormeVex.Quotation;

using WeltaRia.WebCommon;



namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
		#region QuoteDisplayInformation
		/// <summary>
		/// Creates a new DisplayInfo based on the quote id
		/// </summary>
		private ProjectGridDisplayQuoteInfoList LoadQuoteDisplayInfo(DisplayFieldMetaDataList metaData, Guid QuoteID, bool loadChildren)
		{
			// Returned empty when no Quotes row matches QuoteID.
			ProjectGridDisplayQuoteInfoList l = new ProjectGridDisplayQuoteInfoList(metaData);

			// The recursion through LoadQuoteDisplayInfoChildren opens a further connection at
			// each level while this one and its reader are still open.
			using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
			{
				pplusConn.Open();
				
				string joinString = string.Empty;
				string whereString = string.Empty;
				string selectString1 = string.Empty;
				// Records which optional tables are already joined, so CompanyName and CompanyId,
				// which both need clients, add that join only once. For example, metadata
				// [CompanyName, CompanyId] gives one clients join and the select suffix ",
				// Clients.ClientName , Clients.IntegrationID ".
				List<ProjectTreeJoinTables> additionalJoinTables = new List<ProjectTreeJoinTables>();

				// build select section based off the display field metadata
				foreach (DisplayFieldMetaData field in metaData)
				{
					// Field types without a case here add nothing to the query. LastServerUpdate
					// needs no case because it is already in the fixed column list.
					switch (field.FieldType)
					{
						case ProjectTreeFieldType.CompanyName:
							if (!additionalJoinTables.Contains(ProjectTreeJoinTables.Clients))
							{
								joinString += " left outer join clients with (NOLOCK) on clients.clientid = quotes.clientid ";
								additionalJoinTables.Add(ProjectTreeJoinTables.Clients);
							}

							// Each fragment starts with a comma because selectString1 is appended
							// after a fixed column list.
							selectString1 += ", Clients.ClientName ";
							break;
						case ProjectTreeFieldType.CompanyId:
							if (!additionalJoinTables.Contains(ProjectTreeJoinTables.Clients))
							{
								joinString += " left outer join clients with (NOLOCK) on clients.clientid = quotes.clientid ";
								additionalJoinTables.Add(ProjectTreeJoinTables.Clients);
							}

							selectString1 += ", Clients.IntegrationID ";
							break;
						case ProjectTreeFieldType.ShipToName:
							if (!additionalJoinTables.Contains(ProjectTreeJoinTables.Contacts))
							{
								// The left outer join on the quote's CustomerContactID keeps
								// quotes that have no contact; ShipName then comes back as DBNull.
								joinString += " left outer join contacts with (NOLOCK) on contacts.ContactID = quotes.CustomerContactID ";
								additionalJoinTables.Add(ProjectTreeJoinTables.Contacts);
							}

							selectString1 += ", contacts.ShipName ";
							break;
						case ProjectTreeFieldType.CreatedDate:
							selectString1 += ", Quotes.CreationDate ";
							break;
                        case ProjectTreeFieldType.PONumber:
                            selectString1 += ", Quotes.PONumber ";
                            break;
					}
				}

				// Joining QuotesToQuotes on ChildQuoteID supplies the row's ParentQuoteID. A root
				// quote has no match, so its ParentQuoteID is DBNull.
				const string FromSection = " From Quotes with (NOLOCK) left outer join QuotesToQuotes with (nolock) on Quotes.QuoteID = QuotesToQuotes.ChildQuoteID ";
				string fromString = FromSection + joinString; //Break it into three parts in case we need to pull out the join in the future.

                // The quote ID is passed as a parameter. whereString is still empty at this point,
                // so the filter is the ID alone.
                const string WhereSectionWithID = " Where Quotes.QuoteID = @QuoteID ";
				string whereStringWithID = WhereSectionWithID + whereString;
                // LoadProjectGridDisplayQuoteInfoReader reads these fixed columns by name, and the
                // reader indexer throws for a name that is not in the result. Removing a column
                // here therefore breaks the reader even where it checks for DBNull.
                string selectString = @"Select " + @" Quotes.QuoteID, Quotes.QuoteName, Quotes.ProjectName, Quotes.status, Quotes.quotelocation, Quotes.quotenumber, Quotes.errorstatus, Quotes.FlagStatus, Quotes.readonly, Quotes.HasNoManufacturerLines, Quotes.HasLinesThatHaveNotBeenOrdered, Quotes.IsInvoiced, Quotes.ChildType, Quotes.EarliestLRD, Quotes.AllLinesPastLRD, Quotes.HasChildQuotes, QuotesToQuotes.ParentQuoteID, Quotes.LastServerUpdate, Quotes.ContactName, Quotes.ManufacturingStatus " + selectString1;
                // MAX(1) over the child links yields 1 when the quote has at least one child and
                // NULL when it has none.
                selectString += ", HasChildQuotes = (SELECT MAX(1) FROM QuotesToQuotes WITH (NOLOCK) WHERE QuotesToQuotes.ParentQuoteID = Quotes.QuoteID) ";
                selectString += ", Quotes.WorkflowQueueStatus ";
                // The alias keeps the queue's status apart from Quotes.status, so the reader can
                // compare the two.
                selectString += ", ProcessQueue.Status AS PQStatus";
                selectString += selectString1;

                // This fragment has no leading space and relies on the trailing space of
                // FromSection or of the last join. WhereSectionWithID supplies its own leading
                // space.
                const string workflowQueueJoinString = "left outer join ProcessQueue ON Quotes.QuoteID = ProcessQueue.QuoteID";
				// The final text runs in this order: select list, FROM Quotes with the
				// QuotesToQuotes join, any clients or contacts joins, the ProcessQueue join, then
				// WHERE.
				SqlCommand cmd = new SqlCommand(selectString + fromString + workflowQueueJoinString + whereStringWithID, pplusConn);
				cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
				cmd.Parameters[0].Value = QuoteID;

				using (SqlDataReader myReader = cmd.ExecuteReader())
				{
					// Only the first row is read. Any further rows the outer joins produce are
					// ignored.
					if (myReader.Read())
					{
						ProjectGridDisplayQuoteInfo prd = new ProjectGridDisplayQuoteInfo();
						LoadProjectGridDisplayQuoteInfoReader(metaData, prd, myReader);
                        l.Add(prd);

						// Descendants are appended after their parent, so the list is in
						// depth-first pre-order: parent, first child, that child's descendants,
						// then the second child. The reader and connection stay open during this
						// call.
						if (loadChildren)
                            l.AddRange(LoadQuoteDisplayInfoChildren(metaData, prd.QuoteID));
					}

					myReader.Close();
				}

				pplusConn.Close();
			}

			return l;
		}

		/// <summary>
		/// Creates a new DisplayInfo based on the parent id's children
		/// </summary>
		private ProjectGridDisplayQuoteInfoList LoadQuoteDisplayInfoChildren(DisplayFieldMetaDataList metaData, Guid parentQuoteID)
		{
			ProjectGridDisplayQuoteInfoList l = new ProjectGridDisplayQuoteInfoList(metaData);
			
			using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
			{
                pplusConn.Open();

                // Child IDs come from the link table alone. Each one is then loaded with its full
                // display row by LoadQuoteDisplayInfo.
                SqlCommand cmd = new SqlCommand("select childquoteid from quotestoquotes where parentquoteid = @QuoteID", pplusConn);
                cmd.Parameters.AddWithValue("@QuoteID", parentQuoteID);

                using (SqlDataReader myReader = cmd.ExecuteReader())
                {
                    while (myReader.Read())
					{
                        // Passing true makes each child load its own children, so the recursion
                        // goes all the way down. A child ID with no Quotes row returns an empty
                        // list, which stops descent below it.
                        l.AddRange(LoadQuoteDisplayInfo(metaData, myReader.GetGuid(0), true));
                    }

                    myReader.Close();
                }

                pplusConn.Close();
            }

			return l;
		}

		/// <summary>
		/// Load in data from the reader to our display information
		/// </summary>
		private void LoadProjectGridDisplayQuoteInfoReader(DisplayFieldMetaDataList metaData, ProjectGridDisplayQuoteInfo info, SqlDataReader reader)
		{
			// QuoteID and Status are cast with no DBNull check, so the row must hold non-null
			// values for both.
			Guid id = (Guid)reader["QuoteID"];
			info.QuoteID = id;

			if (reader["ParentQuoteID"] != DBNull.Value)
				info.ParentQuoteID = (Guid)reader["ParentQuoteID"];

			if (reader["HasChildQuotes"] != DBNull.Value)
				info.HasChildQuotes = Convert.ToBoolean(reader["HasChildQuotes"]);

			// Unboxing straight to the enum needs the column's CLR type to match QuoteStatus's
			// underlying type exactly. The other enums go through Convert, which accepts any
			// numeric type.
			info.QuoteStatus = (QuoteStatus)reader["Status"];

			if (reader["ManufacturingStatus"] != DBNull.Value)
				info.ManufacturingStatus = (TormeVex.Scheduling.ScheduledStatus)(Convert.ToInt32(reader["ManufacturingStatus"]));

			if (reader["QuoteName"] != DBNull.Value)
				info.QuoteName = (string)reader["QuoteName"];

			if (reader["ProjectName"] != DBNull.Value)
				info.ProjectName = (string)reader["ProjectName"];

			if (reader["QuoteNumber"] != DBNull.Value)
				info.QuoteNumber = (string)reader["QuoteNumber"];

			if (reader["ErrorStatus"] != DBNull.Value)
				info.QuoteError = (QuoteErrors)Convert.ToInt16(reader["ErrorStatus"]);

			if (reader["FlagStatus"] != DBNull.Value)
				info.QuoteFlag = (QuoteFlags)Convert.ToInt32(reader["FlagStatus"]);

			// The value is unboxed as int before conversion, so this needs an int-typed column; a
			// bit column arrives as bool and would not unbox.
			if (reader["ReadOnly"] != DBNull.Value)
				info.ReadOnly = Convert.ToBoolean((int)reader["ReadOnly"]);

			if (reader["HasLinesThatHaveNotBeenOrdered"] != DBNull.Value)
				info.HasLinesThatHaveNotBeenOrdered = Convert.ToBoolean(reader["HasLinesThatHaveNotBeenOrdered"]);

			if (reader["HasNoManufacturerLines"] != DBNull.Value)
				info.HasNoManufacturerLines = Convert.ToBoolean(reader["HasNoManufacturerLines"]);

			if (reader["ChildType"] != DBNull.Value)
				info.ChildType = (ChildQuoteTypes)Convert.ToInt32(reader["ChildType"]);

			// Converting through Int32 first turns numeric or bit values into a bool, where any
			// nonzero value means true.
			if (reader["IsInvoiced"] != DBNull.Value)
				info.IsInvoiced = Convert.ToBoolean(Convert.ToInt32(reader["IsInvoiced"]));

			if (reader["EarliestLRD"] != DBNull.Value)
				info.EarliestLRD = Convert.ToDateTime(reader["EarliestLRD"]);

			if (reader["AllLinesPastLRD"] != DBNull.Value)
				info.AllLinesPastLRD = Convert.ToBoolean(reader["AllLinesPastLRD"]);

            if (reader["WorkflowQueueStatus"] != DBNull.Value)
				info.WorkflowQueueStatus = Convert.ToInt32(reader["WorkflowQueueStatus"]);

			// A ProcessQueue row overrides the quote's status only when the queue status is
			// Processing. For example, Quotes.status Open with PQStatus Processing is shown as
			// Processing, while any other queue status leaves Open in place.
			if (reader["PQStatus"] != DBNull.Value)
			{
				QuoteStatus workflowStatus = (QuoteStatus)reader["PQStatus"];

				if (workflowStatus == QuoteStatus.Processing)
					info.QuoteStatus = workflowStatus;
			}

			// Optional values are read only when the metadata requested them, which matches the
			// columns the select added for those fields.
			if (metaData.ContainsType(ProjectTreeFieldType.CompanyName) && reader["ClientName"] != DBNull.Value)
				info.OtherDisplayValues.AddNew(ProjectTreeFieldType.CompanyName, (string)reader["ClientName"]);

			if (metaData.ContainsType(ProjectTreeFieldType.CompanyId) && reader["IntegrationID"] != DBNull.Value)
				info.OtherDisplayValues.AddNew(ProjectTreeFieldType.CompanyId, (string)reader["IntegrationID"]);

            // When no contact matched, or the contact's ShipName is null, the quote's own
            // ContactName is used as the ship-to name.
            if (metaData.ContainsType(ProjectTreeFieldType.ShipToName))
            {
                if (reader["ShipName"] != DBNull.Value)
                    info.OtherDisplayValues.AddNew(ProjectTreeFieldType.ShipToName, (string)reader["ShipName"]);

                else if (reader["ContactName"] != DBNull.Value)
                    info.OtherDisplayValues.AddNew(ProjectTreeFieldType.ShipToName, (string)reader["ContactName"]);
            }

			if (metaData.ContainsType(ProjectTreeFieldType.CreatedDate) && reader["CreationDate"] != DBNull.Value)
				info.OtherDisplayValues.AddNew(ProjectTreeFieldType.CreatedDate, (DateTime)reader["CreationDate"]);

            if (metaData.ContainsType(ProjectTreeFieldType.PONumber) && reader["PONumber"] != DBNull.Value)
                info.OtherDisplayValues.AddNew(ProjectTreeFieldType.PONumber, (string)reader["PONumber"]);

			// LastServerUpdate comes from the fixed column list, so no join is involved and only
			// the metadata check decides whether it is shown.
			if (metaData.ContainsType(ProjectTreeFieldType.LastServerUpdate) && reader["LastServerUpdate"] != DBNull.Value)
				info.OtherDisplayValues.AddNew(ProjectTreeFieldType.LastServerUpdate, (DateTime)reader["LastServerUpdate"]);
		}
		#endregion QuoteDisplayInformation

        #region Project Tree
        /// <summary>
        /// Returns the top-level ancestor of QuoteID, not necessarily QuoteID itself, as read by
        /// dbo.GetQuoteTreeInfo. Returns null when that procedure yields no row. Children are
        /// loaded only when requested and the root reports that it has them.
        /// </summary>
        public override ZALDETIA.IDataAccess.QuoteLimitedInfo BuildQuoteTree(Guid QuoteID, bool loadChildren)
		{
			ZALDETIA.IDataAccess.QuoteLimitedInfo rootQuoteInfo = null;

            using (SqlConnection pplusConn = new SqlConnection(this.sDataBaseLocation))
			{
				pplusConn.Open();
				// This runs on the same open connection before the tree procedure.
				// FindParentQuoteID closes each of its readers, which leaves the connection free
				// for the next command.
				Guid ParentQuoteID = FindParentQuoteID(QuoteID, pplusConn);
				
				using (SqlCommand myselectCmd = new SqlCommand("dbo.GetQuoteTreeInfo", pplusConn))
				{
					myselectCmd.CommandTimeout = CommandTimeOut;
					myselectCmd.CommandType = System.Data.CommandType.StoredProcedure;
					myselectCmd.Parameters.AddWithValue("@QuoteID", ParentQuoteID);
					using (SqlDataReader myReader = myselectCmd.ExecuteReader())
					{
						if (myReader.Read())
						{
							rootQuoteInfo = new ZALDETIA.IDataAccess.QuoteLimitedInfo();

							rootQuoteInfo.Status = QuoteStatus.Open;
							rootQuoteInfo.QuoteID = (Guid)myReader["QuoteID"];

							if (myReader["QuoteName"] != System.DBNull.Value)
								rootQuoteInfo.QuoteName = (string)myReader["QuoteName"];

							if (myReader["ProjectName"] != System.DBNull.Value)
								rootQuoteInfo.ProjectName = (string)myReader["ProjectName"];

							if (myReader["QuoteNumber"] != System.DBNull.Value)
								rootQuoteInfo.QuoteNumber = (string)myReader["QuoteNumber"];

							if (myReader["ErrorStatus"] != DBNull.Value)
								rootQuoteInfo.QuoteError = (QuoteErrors)Convert.ToInt16(myReader["ErrorStatus"]);

							if (myReader["FlagStatus"] != DBNull.Value)
								rootQuoteInfo.QuoteFlag = (QuoteFlags)Convert.ToInt32(myReader["FlagStatus"]);

							if (myReader["HasNoManufacturerLines"] != DBNull.Value)
								rootQuoteInfo.HasNoManufacturerLines = Convert.ToBoolean(myReader["HasNoManufacturerLines"]);

							if (myReader["EarliestLRD"] != DBNull.Value)
								rootQuoteInfo.EarliestLRD = Convert.ToDateTime(myReader["EarliestLRD"]);

							if (myReader["ReadOnly"] != DBNull.Value)
								rootQuoteInfo.ReadOnly = Convert.ToBoolean((int)myReader["ReadOnly"]);

							if (myReader["ChildType"] != DBNull.Value)
								rootQuoteInfo.ChildType = (ChildQuoteTypes)Convert.ToInt32(myReader["ChildType"]);

							if (myReader["IsInvoiced"] != DBNull.Value)
								rootQuoteInfo.Invoiced = Convert.ToBoolean(myReader["IsInvoiced"]);

							if (myReader["HasChildQuotes"] != DBNull.Value)
								rootQuoteInfo.HasChildQuotes = Convert.ToBoolean(myReader["HasChildQuotes"]);

							rootQuoteInfo.Status = (QuoteStatus)myReader["Status"];
							// Status and QuoteLocation are unboxed directly. They must be non-null
							// and of exactly the enums' underlying types.
							rootQuoteInfo.Location = (QuoteLocations)myReader["QuoteLocation"];

							if (myReader["ManufacturingStatus"] != DBNull.Value)
								rootQuoteInfo.ManufacturingStatus = (TormeVex.Scheduling.ScheduledStatus)(Convert.ToInt32(myReader["ManufacturingStatus"]));

							if (myReader["TotalDealerPrice"] != DBNull.Value)
								rootQuoteInfo.TotalDealerPrice = Convert.ToDouble(myReader["TotalDealerPrice"]);

							if (myReader["TotalTwoStepPrice"] != DBNull.Value)
								rootQuoteInfo.TotalTwoStepPrice = Convert.ToDouble(myReader["TotalTwoStepPrice"]);

							if (myReader["TotalCustomerPrice"] != DBNull.Value)
								rootQuoteInfo.TotalCustomerPrice = Convert.ToDouble(myReader["TotalCustomerPrice"]);

							if (myReader["CreationDate"] != DBNull.Value)
								rootQuoteInfo.CreationDate = Convert.ToDateTime(myReader["CreationDate"]);

							if (myReader["PONumber"] != DBNull.Value)
								rootQuoteInfo.PONumber = (string)myReader["PONumber"];

							if (myReader["QuoteType"] != DBNull.Value)
								rootQuoteInfo.QuoteType = (QuoteTypes)Convert.ToInt32(myReader["QuoteType"]);

							// When this condition is false, Children keeps whatever value
							// QuoteLimitedInfo gives it by default.
							if (loadChildren && rootQuoteInfo.HasChildQuotes)
								rootQuoteInfo.Children = GetQuoteChildren(rootQuoteInfo.QuoteID);
						}

						myReader.Close();
						pplusConn.Close(); // this method creates its own connection 
					}
				}
			}

			return rootQuoteInfo;
		}

		/// <summary>
		/// Walks parent links upward by recursion. Each call asks dbo.GetParentQuoteID for the
		/// parent of the given ID and recurses on the result; when no row comes back, that ID is
		/// the top. For example, C with parent B, whose parent is A, goes C, B, A, and A is
		/// returned. A quote with no parent returns itself.
		/// </summary>
		private Guid FindParentQuoteID(Guid QuoteID, SqlConnection pplusConn)
		{
			Guid retVal = QuoteID;

			SqlCommand myselectCmd = new SqlCommand("dbo.GetParentQuoteID", pplusConn);
			myselectCmd.CommandType = System.Data.CommandType.StoredProcedure;
			myselectCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
			myselectCmd.CommandTimeout = CommandTimeOut;
			SqlDataReader myReader = myselectCmd.ExecuteReader();
			if (myReader.Read())
			{
				Guid ParentQuoteID = myReader.GetGuid(0);
				// The reader is closed before recursing because the next call runs a command on
				// this same connection, and a connection cannot have two readers open unless
				// multiple active result sets are enabled.
				myReader.Close();
				retVal = FindParentQuoteID(ParentQuoteID, pplusConn);
			}
			else
			{
				myReader.Close();
			}

			return retVal;
		}

		#endregion ProjectTree

		#region CompanyInformation
		/// <summary>
		/// When no company matches, returns a new, default TwoStepCompanyData rather than null.
		/// </summary>
		public override TwoStepCompanyData GetCompany(Guid CompanyID)
		{
			TwoStepCompanyData retVal = new TwoStepCompanyData();

			using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
			{
				conn.Open();

				using (SqlCommand myselectCmd = new SqlCommand("SELECT * FROM TwoStepCompany WHERE CompanyID = @CompanyID", conn))
				{
					myselectCmd.Parameters.AddWithValue("@CompanyID", CompanyID);
					myselectCmd.CommandType = System.Data.CommandType.Text;
					using (SqlDataReader myReader = myselectCmd.ExecuteReader())
					{
						if (myReader.Read())
							retVal = ReadTwoStepCompanyData(myReader);
					}
				}
			}
			return retVal;
		}

		public override TwoStepCompanyDataList GetCompanyList(Guid ClientID)
		{
			TwoStepCompanyDataList retVal = new TwoStepCompanyDataList();

			// An empty ClientID returns an empty list without touching the database.
			if (ClientID != Guid.Empty)
			{
				using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
				{
					conn.Open();

					using (SqlCommand myselectCmd = new SqlCommand("SELECT * FROM TwoStepCompany WHERE ClientID = @ClientID ORDER BY CompanyName", conn))
					{
						SqlParameter parameterClientID = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
						parameterClientID.Value = ClientID;
						myselectCmd.Parameters.Add(parameterClientID);
						myselectCmd.CommandType = System.Data.CommandType.Text;
						myselectCmd.CommandTimeout = CommandTimeOut;

						using (SqlDataReader myReader = myselectCmd.ExecuteReader())
						{
							while (myReader.Read())
							{
								TwoStepCompanyData tscd = ReadTwoStepCompanyData(myReader);
								// A null connection makes GetTwoStepCompanyDiscounts open a
								// separate connection for each company while this reader stays
								// open.
								tscd.Discounts = GetTwoStepCompanyDiscounts(tscd.CompanyID, null);
								retVal.Add(tscd);
							}
						}
					}
				}
			}

			return retVal;
		}

		/// <summary>
		/// Maps one TwoStepCompany row by column name. ClientID, CompanyID and CompanyName must be
		/// non-null; other null columns leave the property at its default. The markup amount and
		/// percentage columns are unboxed as decimal and so need decimal columns, while the TwoStep
		/// markup values go through Convert.ToDecimal and accept any numeric type.
		/// </summary>
		private TwoStepCompanyData ReadTwoStepCompanyData(SqlDataReader myReader)
		{
			TwoStepCompanyData tscd = new TwoStepCompanyData();
			tscd.ClientID = (Guid)myReader["ClientID"];
			tscd.CompanyID = (Guid)myReader["CompanyID"];
			tscd.CompanyName = (string)myReader["CompanyName"];
			if (myReader["CompanyAddress1"] != DBNull.Value)
				tscd.CompanyAddress1 = (string)myReader["CompanyAddress1"];
			if (myReader["CompanyAddress2"] != DBNull.Value)
				tscd.CompanyAddress2 = (string)myReader["CompanyAddress2"];
			if (myReader["CompanyAddress3"] != DBNull.Value)
				tscd.CompanyAddress3 = (string)myReader["CompanyAddress3"];
			if (myReader["CompanyCity"] != DBNull.Value)
				tscd.CompanyCity = (string)myReader["CompanyCity"];
			if (myReader["CompanyState"] != DBNull.Value)
				tscd.CompanyState = (string)myReader["CompanyState"];
			if (myReader["CompanyFax"] != DBNull.Value)
				tscd.CompanyFax = (string)myReader["CompanyFax"];
			if (myReader["CompanyPhone"] != DBNull.Value)
				tscd.CompanyPhone = (string)myReader["CompanyPhone"];
			if (myReader["CompanyZip"] != DBNull.Value)
				tscd.CompanyZip = (string)myReader["CompanyZip"];
			if (myReader["CompanyEmail"] != DBNull.Value)
				tscd.CompanyEmail = (string)myReader["CompanyEmail"];
			if (myReader["IntegrationID"] != DBNull.Value)
				tscd.CompanyIntegrationID = (string)myReader["IntegrationID"];
            if (myReader["IntegrationID2"] != DBNull.Value)
                tscd.CompanyIntegrationID2 = (string)myReader["IntegrationID2"];
			if (myReader["CompanyCountry"] != DBNull.Value)
				tscd.CompanyCountry = (string)myReader["CompanyCountry"];
			if (myReader["MarkupType"] != DBNull.Value)
				tscd.MarkupType = (TwoStepCompanyMarkupTypes)Convert.ToInt32(myReader["MarkupType"]);
			if (myReader["MarkupPriceType"] != DBNull.Value)
				tscd.MarkupPriceType = (TwoStepCompanyMarkupPriceTypes)Convert.ToInt32(myReader["MarkupPriceType"]);
			if (myReader["PresetMarkupAmount"] != DBNull.Value)
				tscd.PresetMarkupAmount = (decimal)myReader["PresetMarkupAmount"];
			if (myReader["PresetMarkupPercentage"] != DBNull.Value)
				tscd.PresetMarkupPercentage = (decimal)myReader["PresetMarkupPercentage"];
			if (myReader["MinMarkupAmount"] != DBNull.Value)
				tscd.MinMarkupAmount = (decimal)myReader["MinMarkupAmount"];
			if (myReader["MinMarkupPercentage"] != DBNull.Value)
				tscd.MinMarkupPercentage = (decimal)myReader["MinMarkupPercentage"];
			if (myReader["MaxMarkupAmount"] != DBNull.Value)
				tscd.MaxMarkupAmount = (decimal)myReader["MaxMarkupAmount"];
			if (myReader["MaxMarkupPercentage"] != DBNull.Value)
				tscd.MaxMarkupPercentage = (decimal)myReader["MaxMarkupPercentage"];
			if (myReader["TwoStepMarkupAmt"] != DBNull.Value)
				tscd.TwoStepMarkupAmt = Convert.ToDecimal(myReader["TwoStepMarkupAmt"]);
			if (myReader["TwoStepMarkupPct"] != DBNull.Value)
				tscd.TwoStepMarkupPct = Convert.ToDecimal(myReader["TwoStepMarkupPct"]);
			return tscd;
		}

		public override string GetTwoStepCompanyName(Guid companyID)
		{
			string retVal = string.Empty;
			using (SqlConnection fenmeroConnection = new SqlConnection())
			{
				// This query uses m_sFENMEROConnectionNoEnlist rather than sDataBaseLocation,
				// unlike the other company methods.
				fenmeroConnection.ConnectionString = this.m_sFENMEROConnectionNoEnlist;
				fenmeroConnection.Open();

				using (SqlCommand myselectCmd = new SqlCommand("GetTwoStepCompanyName", fenmeroConnection))
				{
					myselectCmd.CommandTimeout = CommandTimeOut;
					myselectCmd.CommandType = CommandType.StoredProcedure;
					myselectCmd.Parameters.AddWithValue("@ID", companyID);

					using (SqlDataReader myReader = myselectCmd.ExecuteReader())
					{
						// Returns an empty string when the procedure yields no row. GetString
						// requires the first column to be a non-null string.
						if (myReader.Read())
							retVal = myReader.GetString(0);

						myReader.Close();
						fenmeroConnection.Close();
					}
				}
			}
			return retVal;
		}

		/// <summary>
		/// A connection supplied by the caller is used as-is, must be a SqlConnection, and is not
		/// disposed here. When it is null, one is taken from GetSqlConnection and disposed in the
		/// finally block. Returns TwoStepCostOnly when the procedure yields no value or NULL.
		/// </summary>
		public override TwoStepCompanyMarkupPriceTypes GetTwoStepCompanyMarkupPriceType(Guid companyID, DbConnection connection)
		{
			SqlCommand cmd = null;
			TwoStepCompanyMarkupPriceTypes retVal = TwoStepCompanyMarkupPriceTypes.TwoStepCostOnly;
			bool dispose = false;

			try
			{
				if (connection == null)
				{
					connection = GetSqlConnection();
					dispose = true;
				}

				cmd = new SqlCommand("GetTwoStepCompanyMarkupPriceType", (SqlConnection)connection);
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.CommandTimeout = CommandTimeOut;
				cmd.Parameters.AddWithValue("@CompanyID", companyID);
				object result = cmd.ExecuteScalar();

				if (result != null && result != DBNull.Value)
					retVal = (TwoStepCompanyMarkupPriceTypes)Convert.ToInt32(result);
			}
			finally
			{
				if (cmd != null) cmd.Dispose();
				if (dispose && connection != null) connection.Dispose();
			}

			return retVal;
		}

		public override TwoStepCompanyMarkupTypes GetTwoStepCompanyMarkupType(Guid companyID)
		{
			// This default is kept when the procedure returns no row or NULL.
			TwoStepCompanyMarkupTypes retVal = TwoStepCompanyMarkupTypes.TwoStepDefault;

			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand myselectCmd = new SqlCommand("GetTwoStepCompanyMarkupType", conn))
				{
					myselectCmd.CommandType = CommandType.StoredProcedure;
					myselectCmd.CommandTimeout = CommandTimeOut;
					myselectCmd.Parameters.AddWithValue("@CompanyID", companyID);
					object result = myselectCmd.ExecuteScalar();
					if (result != null && result != DBNull.Value)
						retVal = (TwoStepCompanyMarkupTypes)Convert.ToInt32(result);
				}
			}

			return retVal;
		}

		/// <summary>
		/// Uses the same connection ownership rule as GetTwoStepCompanyMarkupPriceType: only a
		/// connection created here is disposed.
		/// </summary>
		public override TwoStepCompanyDiscountList GetTwoStepCompanyDiscounts(Guid twoStepCompanyID, DbConnection connection)
		{
			bool dispose = false;
			TwoStepCompanyDiscountList result = new TwoStepCompanyDiscountList();

			// The connection is obtained before the try block, so if GetSqlConnection throws,
			// nothing is left to dispose.
			if (connection == null)
			{
				connection = GetSqlConnection();
				dispose = true;
			}
			try
			{
				using (SqlCommand myselectCmd = new SqlCommand("dbo.GetTwoStepCompanyDiscounts", (SqlConnection)connection))
				{
					myselectCmd.CommandType = System.Data.CommandType.StoredProcedure;
					myselectCmd.CommandTimeout = CommandTimeOut;
					myselectCmd.Parameters.AddWithValue("@TwoStepCompanyID", twoStepCompanyID);

					using (SqlDataReader myReader = myselectCmd.ExecuteReader())
					{
						while (myReader.Read())
						{
							TwoStepCompanyDiscount discount = new TwoStepCompanyDiscount();
							// Going through Convert.ToString lets DiscountID be read whether the
							// column holds a uniqueidentifier or a GUID in text form.
							discount.DiscountID = new Guid(Convert.ToString(myReader["DiscountID"]));
							discount.DiscountPercentage = (decimal)myReader["DiscountPercentage"];
							discount.DiscountName = (string)myReader["DiscountName"];
							result.Add(discount);
						}
					}
				}
			}
			finally
			{
				if (dispose)
					connection.Dispose();
			}
			return result;
		}

		public override bool ClientHasUserWithTwoStepSecurity(Guid clientID)
		{
			// Stays false when the procedure returns no row or NULL. Otherwise Convert.ToBoolean
			// turns any nonzero number into true.
			bool retVal = false;

			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand myselectCmd = new SqlCommand("dbo.ClientHasUserWithTwoStepSecurity", conn))
				{
					myselectCmd.CommandType = CommandType.StoredProcedure;
					myselectCmd.CommandTimeout = CommandTimeOut;
					myselectCmd.Parameters.AddWithValue("@ClientID", clientID);
					object result = myselectCmd.ExecuteScalar();
					if (result != null && result != DBNull.Value)
						retVal = Convert.ToBoolean(result);
				}
			}

			return retVal;
		}
		#endregion CompanyInformation
	}
}
