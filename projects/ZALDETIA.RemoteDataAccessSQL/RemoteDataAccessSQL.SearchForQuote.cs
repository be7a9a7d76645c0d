/*
 * Builds and runs a quote search query, then reads the rows back into QuoteSearchResult objects.
 * The query is assembled in a StringBuilder in a fixed order: column list, access-limiting
 * conditions, optional joins, WHERE, ORDER BY and hint. When archive search is on, every Quotes
 * reference is then rewritten to an archive view. SearchForQuote adds its own conditions and the
 * @UserID parameter to the caller's SearchParams lists before composing the WHERE, so those lists
 * hold the final filter. The other methods are single-value lookups: LoadQuote resolves a quote
 * number to an ID and delegates to another LoadQuote overload, while GetShipDate and
 * GetDateRequested each read one date column. All of them share sDataBaseLocation and, except
 * GetDateRequested, CommandTimeOut.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Text;

using TormeVex;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using ZALDETIA.IDataAccess;
using ZALDETIA.User;

//---------------------------------------------------------------------------
namespace ZALDETIA.RemoteDataAccessSQL
{
	//---------------------------------------------------------------------------
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
        //------------------------------------------------------------------
        public override QuoteSearchResultList SearchForQuote(SqlSearchParameters SearchParams)
        {
            // The same list is returned whatever happens, so callers get an empty list rather than
            // null when nothing matches.
            QuoteSearchResultList lstSearchResult = new QuoteSearchResultList();

            // A null parameter set returns the empty list without touching the database.
            if (SearchParams == null) return lstSearchResult;

            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT ");
            // A limit of zero or less means no TOP clause, so all matches are returned; for
            // example 50 produces "SELECT TOP 50 ".
            if (SearchParams.MaxNumberOfResults > 0)
            {
                sql.Append("TOP " + SearchParams.MaxNumberOfResults.ToString() + " ");
            }

            // Archive search reads a view instead of Quotes. A non-empty QuoteArchiveSearchFields
            // setting picks the custom view. The same test is repeated for the WHERE clause and
            // for the final rename step, so all three places must pick the same view.
            if (SearchParams.SearchArchive)
            {
                if (!String.IsNullOrEmpty(AppConfig.QuoteArchiveSearchFields))
                {
                    // The archive branch selects every view column plus the client columns. Which
                    // fields the reader below finds therefore depends on that view.
                    sql.AppendLine("Clients.IntegrationID As ClientIntegrationID, Clients.ClientName, ");
                    sql.AppendLine("ArchiveQuoteSearchCustom.* FROM ArchiveQuoteSearchCustom");
                }
                else
                {
                    sql.AppendLine("Clients.IntegrationID As ClientIntegrationID, Clients.ClientName, ");
                    sql.AppendLine("ArchiveQuoteSearch.* FROM ArchiveQuoteSearch");
                }
            }
            else
            {
                // The QSA aliases and the other names here are the exact column names the reader
                // looks up later. Renaming one here without changing the matching lookup leaves
                // that property unset.
                sql.AppendLine(" Quotes.QuoteID, Quotes.QuoteNumber, Quotes.IntegrationID, Quotes.IntegrationID2, Quotes.PONumber, Quotes.DealerPONumber, Quotes.Status, Quotes.ProjectName, Quotes.QuoteName, Quotes.CreationDate, ");
                sql.AppendLine(" Quotes.Field1, Quotes.Field2, Quotes.Field3, Quotes.Field4, Quotes.ClientID, Quotes.UserID, Quotes.FirstOrderDate, Quotes.ChildType, Quotes.SalesRepCode, QuoteContact.ContactComp, ");
                sql.AppendLine(" QuoteShippingAddress.Name As QSAName, QuoteShippingAddress.Address1 As QSAAddress1 , QuoteShippingAddress.Address2 As QSAAddress2, QuoteShippingAddress.Address3 As QSAAddress3, QuoteShippingAddress.City As QSACity, ");
                sql.AppendLine(" QuoteShippingAddress.State As QSAState, QuoteShippingAddress.Country As QSACountry, QuoteShippingAddress.PostalCode As QSAPostalCode, QuoteShippingAddress.County As QSACounty, QuoteShippingAddress.Phone As QSAPhone, ");
                sql.AppendLine(" QuoteShippingAddress.Fax As QSAFax, QuoteShippingAddress.ClientShippingRecordID As QSAClientShippingRecordID, QuoteShippingAddress.AddressOverride As QSAAddressOverride, QuoteShippingAddress.Lot As QSALot, ");
                sql.AppendLine(" QuoteShippingAddress.CustomField1 AS QSACustomField1, QuoteShippingAddress.CustomField2 AS QSACustomField2, QuoteShippingAddress.CustomField3 AS QSACustomField3, ");
                sql.AppendLine(" Clients.IntegrationID As ClientIntegrationID, Clients.IntegrationID2 As ClientIntegrationID2, Clients.ClientName, Users.UserName ");
                // These optional columns may be absent from the result. The reader checks the
                // column list before reading them, so leaving them out is harmless.
                if (SearchParams.ShowAggregateQuoteStatuses)
                {
                    sql.AppendLine(", Quotes.ManufacturingStatus ");
                }
                if (SearchParams.ShowWorkflowQuotesAsOrdered)
                {
                    sql.AppendLine(", Quotes.WorkflowQueueStatus ");
                }
                // IncidentNumber and ContactComp come from tables that are LEFT JOINed further
                // down, so these columns are null when no matching row exists.
                sql.AppendLine(", CustomOrderVerification.IncidentNumber AS IncidentNumber ");
                sql.AppendLine(", Quotes.Opportunity AS OpportunityID ");
                sql.AppendLine(", Quotes.SiteMeasurementDate, Quotes.FollowupDate ");
                sql.AppendLine(", Quotes.LastServerUpdate ");
                // NOLOCK reads without taking shared locks, so results can include rows from
                // transactions that have not committed. Every join is appended after this FROM.
                sql.AppendLine("FROM Quotes WITH (NOLOCK)");
            }
            // The manufacturer check decides two things: whether the viewable-rights block can
            // apply, and whether the UsersToClients restriction below is added.
            bool isManufacturer = UserIsManufacturer(SearchParams.UserID);
            // The block is entered for viewable-rights searches or for non-manufacturers not
            // importing all quotes. A clause is only built when SearchWithinViewableRights is set;
            // otherwise whereClause stays empty and nothing is added.
            if (SearchParams.SearchWithinViewableRights || (!isManufacturer && !SearchParams.ImportAllQuotes))
            {
                string whereClause = string.Empty;

                if (SearchParams.SearchWithinViewableRights)
                {
                    // check for UserID param - don't add it twice
                    if (!SearchParams.SqlParameters.Exists(info => info.Name.Equals("@UserID", StringComparison.OrdinalIgnoreCase)))
                    {
                        // Several branches may each need @UserID. The existence check keeps a
                        // single entry so the command never gets the same parameter name twice.
                        SqlParameterInfo userIDParam = new SqlParameterInfo();
                        userIDParam.Type = SqlDbType.UniqueIdentifier;
                        userIDParam.Name = "@UserID";
                        userIDParam.Value = SearchParams.UserID;
                        SearchParams.SqlParameters.Add(userIDParam);
                    }

                    // The viewable-rights rule keeps quotes owned by the user, or quotes whose
                    // sales rep code is one of the codes linked to the user through
                    // UsersToSalesRep.
                    if (SearchParams.SearchArchive)
                    {
                        if (!String.IsNullOrEmpty(AppConfig.QuoteArchiveSearchFields))
                        {
                            whereClause = "(ArchiveQuoteSearchCustom.UserID = @UserID " +
                                "OR ArchiveQuoteSearchCustom.SalesRepCode IN ";
                        }
                        else
                        {
                            whereClause = "(ArchiveQuoteSearch.UserID = @UserID " +
                                "OR ArchiveQuoteSearch.SalesRepCode IN ";
                        }
                        // The subquery's closing paren ends the IN list. The outer paren opened
                        // before UserID is still open here and is closed just before the clause is
                        // stored.
                        whereClause += "(SELECT SalesRepCode FROM UsersToSalesRep WITH (NOLOCK) " +
                            "INNER JOIN SalesRep WITH (NOLOCK) " +
                            "ON UsersToSalesRep.SalesRepID = SalesRep.SalesRepID " +
                            "WHERE UsersToSalesRep.UserID = @UserID)";
                    }
                    else
                    {
                        // Here is how the parens balance: "(Quotes.UserID = @UserID OR ... IN
                        // (SELECT ... @UserID)" has one unclosed paren. The step below appends it,
                        // giving a balanced clause.
                        whereClause = "(Quotes.UserID = @UserID " +
                            "OR Quotes.SalesRepCode IN (SELECT SalesRepCode FROM UsersToSalesRep WITH (NOLOCK) " +
                            "INNER JOIN SalesRep WITH (NOLOCK) " +
                            "ON UsersToSalesRep.SalesRepID = SalesRep.SalesRepID " +
                            "WHERE UsersToSalesRep.UserID = @UserID)";
                    }
                }

                // The guard keeps a lone ")" from being added when no clause was built.
                if (!string.IsNullOrEmpty(whereClause))
                {
                    whereClause += ")"; // close off parens in where clause string

                    // The caller's WhereClauses list is modified in place. Reusing the same
                    // SearchParams object for another call adds this clause again.
                    SearchParams.WhereClauses.Add(whereClause);
                }
            }

            // this doesn't really work and is really just here for backward compatibility. Users with
            // rights to CanOnlyAccessOwnQuotes will not see quotes/orders that are created by a different
            // user, and quotes/orders created by this user but with a different rep code than that is assigned
            // to this user will not appear either. Not a big deal, it's a legacy security issue that no one seems
            // to use, but big flaw that could really result in an empty quote list for a user with this activated.
            // Its really just for back compatibility and to maintain that security right if someone wants to use it.
            if (UserSecurityParser.ValidateSecurity(GetUserSecurity(), "CanOnlyAccessOwnQuotes"))
            {
                // check for UserID param - don't add it twice
                if (!SearchParams.SqlParameters.Exists(info => info.Name.Equals("@UserID", StringComparison.OrdinalIgnoreCase)))
                {
                    SqlParameterInfo userIDParam = new SqlParameterInfo();
                    userIDParam.Type = SqlDbType.UniqueIdentifier;
                    userIDParam.Name = "@UserID";
                    userIDParam.Value = SearchParams.UserID;
                    SearchParams.SqlParameters.Add(userIDParam);
                }

                // This clause, like every WHERE entry, is later wrapped in parens, giving
                // "(Quotes.UserID". In archive mode the "(Quotes." rewrite then redirects it to
                // the archive view.
                SearchParams.WhereClauses.Add("Quotes.UserID = @UserID ");
            }

            // Non-manufacturers only see quotes whose client is linked to them in UsersToClients.
            // The inner join and the UserID condition together enforce that.
            if (!isManufacturer)
            {
                string tableClients = "UsersToClients";
                // This join is appended before the Clients join. Its ON condition only uses
                // Quotes, so the order is valid SQL. In archive mode " Quotes.ClientID" is
                // rewritten like every other reference.
                sql.AppendLine(" INNER JOIN " + tableClients + " WITH (NOLOCK) ON " + tableClients + ".ClientID = Quotes.ClientID ");
                // The condition references @UserID, so the parameter must exist. The block below
                // adds it if no earlier branch did.
                SearchParams.WhereClauses.Add(tableClients + ".UserID = @UserID ");

                // check for UserID param - don't add it twice
                if (!SearchParams.SqlParameters.Exists(info => info.Name.Equals("@UserID", StringComparison.OrdinalIgnoreCase)))
                {
                    SqlParameterInfo userIDParam = new SqlParameterInfo();
                    userIDParam.Type = SqlDbType.UniqueIdentifier;
                    userIDParam.Name = "@UserID";
                    userIDParam.Value = SearchParams.UserID;
                    SearchParams.SqlParameters.Add(userIDParam);
                }
            }


            // Each test masks RequiredJoins and compares with the flag, so it is true only when
            // all bits of that flag are set. The combined clients-and-ship-addresses flag is
            // checked first and wins over Client_Inner.
            if ((SearchParams.RequiredJoins & SqlJoins.Clients_And_ClientsShipAddresses_Inner) == SqlJoins.Clients_And_ClientsShipAddresses_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.Clients WITH (NOLOCK) ON Quotes.ClientID = Clients.ClientID LEFT JOIN dbo.ClientsShipAddresses WITH (NOLOCK) ON Clients.ClientID = ClientsShipAddresses.ClientID ");
            }
            else if ((SearchParams.RequiredJoins & SqlJoins.Client_Inner) == SqlJoins.Client_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.Clients WITH (NOLOCK) ON Quotes.ClientID = Clients.ClientID ");
            }
            else
            {
                //clients join must be left because TaxableRegionFilterControl (shipping tax reports search) filters by QuoteShippingAddress which doesn't require Clients,
                //also it is always present in the view, so there is no reason for the left join 
                sql.AppendLine(" LEFT JOIN dbo.Clients WITH (NOLOCK) ON Quotes.ClientID = Clients.ClientID");
            }

            if ((SearchParams.RequiredJoins & SqlJoins.QuoteShippingAddress_Inner) == SqlJoins.QuoteShippingAddress_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.QuoteShippingAddress WITH (NOLOCK) ON Quotes.QuoteID = QuoteShippingAddress.QuoteID ");
            }
            else
            {
                sql.AppendLine(" LEFT JOIN dbo.QuoteShippingAddress WITH (NOLOCK) ON Quotes.QuoteID = QuoteShippingAddress.QuoteID ");
            }

            // Without Users_Inner, a non-archive search still LEFT JOINs Users to get UserName. An
            // archive search gets no Users join, and the reader then reports UserName as "None".
            if ((SearchParams.RequiredJoins & SqlJoins.Users_Inner) == SqlJoins.Users_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.Users WITH (NOLOCK) ON Quotes.UserID = Users.UserID ");
            }
            else if (!SearchParams.SearchArchive)
            {
                sql.AppendLine(" LEFT JOIN dbo.Users WITH (NOLOCK) ON Users.UserID = Quotes.UserID ");
            }

            if ((SearchParams.RequiredJoins & SqlJoins.DealerVendorQuotes_Inner) == SqlJoins.DealerVendorQuotes_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.DealerVendorQuotes WITH (NOLOCK) ON Quotes.QuoteID = DealerVendorQuotes.QuoteID ");
            }

            // Joining line items produces one result row per matching line item, so a quote can
            // appear more than once.
            if ((SearchParams.RequiredJoins & SqlJoins.Vendors_2Inner) == SqlJoins.Vendors_2Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.LineItemMaster WITH (NOLOCK) ON Quotes.QuoteID = LineItemMaster.QuoteID INNER JOIN dbo.DealerVendors WITH (NOLOCK) ON DealerVendors.ID = LineItemMaster.DealerVendorID ");
            }

            // This is an inner join on line items, so quotes without any line item are dropped and
            // quotes with several appear once per item.
            if ((SearchParams.RequiredJoins & SqlJoins.LineItemMaster_Inner) == SqlJoins.LineItemMaster_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.LineItemMaster WITH (NOLOCK) ON Quotes.QuoteID = LineItemMaster.QuoteID ");
            }

            if ((SearchParams.RequiredJoins & SqlJoins.SalesRep_Inner) == SqlJoins.SalesRep_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.SalesRep ON Quotes.SalesRepCode = SalesRep.SalesRepCode ");
            }

            // we don't always need the IncidentNumber from the outer join, but it usually will not have a significant effect
            sql.AppendLine(" LEFT JOIN dbo.CustomOrderVerification WITH (NOLOCK) ON Quotes.QuoteID = CustomOrderVerification.QuoteID ");
            // QuoteContact is always LEFT JOINed because the non-archive column list selects
            // QuoteContact.ContactComp.
            sql.AppendLine(" LEFT JOIN dbo.QuoteContact WITH (NOLOCK) ON Quotes.QuoteID = QuoteContact.QuoteID ");

            if ((SearchParams.RequiredJoins & SqlJoins.QuoteBillingAddress_Inner) == SqlJoins.QuoteBillingAddress_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.QuoteBillingAddress WITH (NOLOCK) ON Quotes.QuoteID = QuoteBillingAddress.QuoteID ");
            }

            if ((SearchParams.RequiredJoins & SqlJoins.ZALRINEXProductCategoryToQuote_Left) == SqlJoins.ZALRINEXProductCategoryToQuote_Left)
            {
                sql.AppendLine(" LEFT JOIN dbo.ZALRINEXProductCategoryToQuote WITH (NOLOCK) ON Quotes.QuoteID = ZALRINEXProductCategoryToQuote.QuoteID ");
            }

            if ((SearchParams.RequiredJoins & SqlJoins.CustomerProjectInformation_Left) == SqlJoins.CustomerProjectInformation_Left)
            {
                sql.AppendLine(" LEFT JOIN dbo.CustomerProjectInformation WITH (NOLOCK) ON Quotes.QuoteID = CustomerProjectInformation.QuoteID ");
            }

            if ((SearchParams.RequiredJoins & SqlJoins.QuoteSoldToBillingAddress_Inner) == SqlJoins.QuoteSoldToBillingAddress_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.QuoteSoldToBillingAddress WITH (NOLOCK) ON Quotes.QuoteID = QuoteSoldToBillingAddress.QuoteID ");
            }

            if ((SearchParams.RequiredJoins & SqlJoins.QuoteSoldToShippingAddress_Inner) == SqlJoins.QuoteSoldToShippingAddress_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.QuoteSoldToShippingAddress WITH (NOLOCK) ON Quotes.QuoteID = QuoteSoldToShippingAddress.QuoteID ");
            }

            if ((SearchParams.RequiredJoins & SqlJoins.QuoteSoldToJobInfoAddress_Inner) == SqlJoins.QuoteSoldToJobInfoAddress_Inner)
            {
                sql.AppendLine(" INNER JOIN dbo.QuoteSoldToJobInfoAddress WITH (NOLOCK) ON Quotes.QuoteID = QuoteSoldToJobInfoAddress.QuoteID ");
            }

            // The clauses are ANDed, each wrapped in parens. For example, clauses "A" and "B"
            // become " WHERE (A) AND (B)". With no clauses, no WHERE is written.
            if (SearchParams.WhereClauses.Count > 0)
                sql.AppendLine(" WHERE ");

            for (int index = 0; index < SearchParams.WhereClauses.Count; index++)
            {
                if (index > 0) sql.Append(" AND ");
                sql.Append("(" + SearchParams.WhereClauses[index] + ")");
            }

            // OrderByClause is appended as given, so it must carry its own ORDER BY keyword. A
            // null value adds only a line break.
            sql.AppendLine(SearchParams.OrderByClause);
            if (!SearchParams.AllowParallelism)
            {
                // MAXDOP 1 restricts SQL Server to a single thread for this query when parallelism
                // is not allowed.
                sql.AppendLine("OPTION(MAXDOP 1)");
            }

            // The rewrite only catches "Quotes." preceded by a space, an open paren or a comma. A
            // reference written any other way would still point at Quotes. For example
            // "(Quotes.UserID" becomes "(ArchiveQuoteSearch.UserID".
            if (SearchParams.SearchArchive)
            {
                if (!String.IsNullOrEmpty(AppConfig.QuoteArchiveSearchFields))
                {
                    sql = sql.Replace(" Quotes.", " ArchiveQuoteSearchCustom.");
                    sql = sql.Replace("(Quotes.", "(ArchiveQuoteSearchCustom.");
                    sql = sql.Replace(",Quotes.", ",ArchiveQuoteSearchCustom.");
                }
                else
                {
                    sql = sql.Replace(" Quotes.", " ArchiveQuoteSearch.");
                    sql = sql.Replace("(Quotes.", "(ArchiveQuoteSearch.");
                    sql = sql.Replace(",Quotes.", ",ArchiveQuoteSearch.");
                }
            }
            // A new SqlConnection starts closed, so the state check always opens it.
            using (SqlConnection connection = new SqlConnection(sDataBaseLocation))
            {
                using (SqlCommand command = new SqlCommand())
                {
                    if (connection.State == ConnectionState.Closed)
                        connection.Open();

                    command.Connection = connection;
                    command.CommandText = sql.ToString();
                    command.CommandTimeout = CommandTimeOut;

                    // AddWithValue infers each parameter's SQL type from the runtime type of its
                    // value.
                    foreach (SqlParameterInfo parameterInfo in SearchParams.SqlParameters)
                    {
                        command.Parameters.AddWithValue(parameterInfo.Name, parameterInfo.Value);
                    }

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        #region Reading Data Into Application Objects
                        // The column list is captured once, from the first row, because it differs
                        // between the Quotes select and the archive views. With no rows it stays
                        // null and is never used.
                        List<string> availableFields = null;
                        while (reader.Read())
                        {
                            if (availableFields == null)
                            {
                                availableFields = new List<string>();
                                for (int i = 0; i < reader.FieldCount; i++)
                                {
                                    availableFields.Add(reader.GetName(i));
                                }
                            }
                            QuoteSearchResult quote = new QuoteSearchResult();

                            // QuoteID, QuoteNumber and UserID are read without checking the column
                            // list, so every query shape must return them. The indexer throws if
                            // one is missing. QuoteID and UserID are cast without a null check.
                            quote.QuotationID = (Guid)reader["QuoteID"];
                            if (reader["QuoteNumber"] != DBNull.Value)
                                quote.QuoteNumber = (string)reader["QuoteNumber"];

                            if (availableFields.Contains("IntegrationID") && reader["IntegrationID"] != DBNull.Value)
                                quote.IntegrationID = (string)reader["IntegrationID"];
                            if (availableFields.Contains("IntegrationID2") && reader["IntegrationID2"] != DBNull.Value)
                                quote.IntegrationID2 = (string)reader["IntegrationID2"];
                            if (availableFields.Contains("PONumber") && reader["PONumber"] != DBNull.Value)
                                quote.PONumber = (string)reader["PONumber"];
                            if (availableFields.Contains("DealerPONumber") && reader["DealerPONumber"] != DBNull.Value)
                                quote.DealerPONumber = (string)reader["DealerPONumber"];
                            if (availableFields.Contains("Status") && reader["Status"] != DBNull.Value)
                                quote.Status = (QuoteStatus)reader["Status"];
                            // ManufacturingStatus goes through Convert.ToInt32 before the enum
                            // cast, so any numeric column type converts.
                            if (availableFields.Contains("ManufacturingStatus") && reader["ManufacturingStatus"] != DBNull.Value)
                                quote.ManufacturingStatus = (ScheduledStatus)Convert.ToInt32(reader["ManufacturingStatus"]);
                            if (availableFields.Contains("ProjectName") && reader["ProjectName"] != DBNull.Value)
                                quote.ProjectName = (string)reader["ProjectName"];
                            if (availableFields.Contains("QuoteName") && reader["QuoteName"] != DBNull.Value)
                                quote.QuotationName = (string)reader["QuoteName"];

                            if (availableFields.Contains("ClientIntegrationID") && reader["ClientIntegrationID"] != DBNull.Value)
                                quote.ClientIntegrationID = (string)reader["ClientIntegrationID"];

                            if (availableFields.Contains("ClientIntegrationID2") && reader["ClientIntegrationID2"] != DBNull.Value)
                                quote.ClientIntegrationID2 = (string)reader["ClientIntegrationID2"];

                            if (availableFields.Contains("CreationDate") && reader["CreationDate"] != DBNull.Value)
                                quote.CreationDate = (DateTime)reader["CreationDate"];

                            // these are part of a whole new update
                            quote.ExtraFields = new List<string>(new string[] {
                                availableFields.Contains("Field1") && reader["Field1"] != DBNull.Value ? (string)reader["Field1"] : "", 
                                availableFields.Contains("Field2") && reader["Field2"] != DBNull.Value ? (string)reader["Field2"] : "", 
                                availableFields.Contains("Field3") && reader["Field3"] != DBNull.Value ? (string)reader["Field3"] : "", 
                                availableFields.Contains("Field4") && reader["Field4"] != DBNull.Value ? (string)reader["Field4"] : ""  
                            });
                            // ExtraFields always has four entries, with a missing or null column
                            // giving an empty string. Lot is taken from Field1.
                            quote.Lot = quote.ExtraFields[0];
                            // Field1 is used as a custom status only when the tab is enabled and
                            // the text exactly matches an enum member name. Enum.IsDefined with a
                            // string is case sensitive and ignores numeric strings, so a value
                            // like "3" yields None.
                            if (!string.IsNullOrEmpty(quote.ExtraFields[0]) && AppConfig.ShowCustomQuoteStatusTab && Enum.IsDefined(typeof(CustomQuoteStatus), quote.ExtraFields[0].ToString()))
                            {
                                quote.CustomQuoteStatusValue = (CustomQuoteStatus)Enum.Parse(typeof(CustomQuoteStatus), quote.ExtraFields[0].ToString());
                            }
                            else
                            {
                                quote.CustomQuoteStatusValue = CustomQuoteStatus.None;
                            }


                            // Block and Model come from Field2 and Field3. Field4 is kept only in
                            // ExtraFields.
                            quote.Block = quote.ExtraFields[1];
                            quote.Model = quote.ExtraFields[2];

                            if (availableFields.Contains("ClientID") && reader["ClientID"] != DBNull.Value)
                                quote.ClientID = (Guid)reader["ClientID"];

                            // The owner ID is stored in a PersonalInfoTag rather than directly on
                            // the result.
                            PersonalInfoTag pit = new PersonalInfoTag();
                            pit.gUserID = (Guid)reader["UserID"];
                            quote.PIT = pit;

                            if (availableFields.Contains("SalesRepCode") && reader["SalesRepCode"] != DBNull.Value)
                                quote.SalesRepCode = (string)reader["SalesRepCode"];

                            // ContactComp is compressed bytes. They are decompressed with
                            // Zip.UnZipData and the result is handed to the client info's
                            // LoadSerialization.
                            if (availableFields.Contains("ContactComp") && reader["ContactComp"] != DBNull.Value)
                                quote.clientinfo.LoadSerialization(Zip.UnZipData((byte[])reader["ContactComp"]));

                            if (availableFields.Contains("WorkflowQueueStatus") && reader["WorkflowQueueStatus"] != DBNull.Value)
                                quote.WorkflowQueueStatus = Convert.ToInt32(reader["WorkflowQueueStatus"]);

                            if (availableFields.Contains("SiteMeasurementDate") && reader["SiteMeasurementDate"] != DBNull.Value)
                                quote.SiteMeasurementDate = Convert.ToDateTime(reader["SiteMeasurementDate"]);

                            if (availableFields.Contains("FollowupDate") && reader["FollowupDate"] != DBNull.Value)
                                quote.FollowUpDate = Convert.ToDateTime(reader["FollowupDate"]);

                            if (availableFields.Contains("LastServerUpdate") && reader["LastServerUpdate"] != DBNull.Value)
                                quote.LastServerUpdate = Convert.ToDateTime(reader["LastServerUpdate"]);

                            // A shipping object is attached to every result even when no shipping
                            // columns exist, so its fields are simply left unset.
                            QuoteShippingInfo shipping = new QuoteShippingInfo();

                            if (availableFields.Contains("QSAName") && reader["QSAName"] != DBNull.Value)
                                shipping.Name = (string)reader["QSAName"];

                            if (availableFields.Contains("QSAAddress1") && reader["QSAAddress1"] != DBNull.Value)
                                shipping.Address1 = (string)reader["QSAAddress1"];

                            // Either column name fills Address1. When both are present,
                            // QuoteShippingAddress is read later and wins.
                            if (availableFields.Contains("QuoteShippingAddress") && reader["QuoteShippingAddress"] != DBNull.Value)
                                shipping.Address1 = (string)reader["QuoteShippingAddress"];

                            if (availableFields.Contains("QSAAddress2") && reader["QSAAddress2"] != DBNull.Value)
                                shipping.Address2 = (string)reader["QSAAddress2"];

                            if (availableFields.Contains("QSAAddress3") && reader["QSAAddress3"] != DBNull.Value)
                                shipping.Address3 = (string)reader["QSAAddress3"];

                            if (availableFields.Contains("QSALot") && reader["QSALot"] != DBNull.Value)
                                shipping.Lot = (string)reader["QSALot"];

                            // Lot works the same way: QuoteShippingLot, read after QSALot, wins
                            // when both exist.
                            if (availableFields.Contains("QuoteShippingLot") && reader["QuoteShippingLot"] != DBNull.Value)
                                shipping.Lot = (string)reader["QuoteShippingLot"];

                            if (availableFields.Contains("QSACity") && reader["QSACity"] != DBNull.Value)
                                shipping.City = (string)reader["QSACity"];

                            if (availableFields.Contains("QSAState") && reader["QSAState"] != DBNull.Value)
                                shipping.State = (string)reader["QSAState"];

                            if (availableFields.Contains("QSACountry") && reader["QSACountry"] != DBNull.Value)
                                shipping.Country = (string)reader["QSACountry"];

                            if (availableFields.Contains("QSAPostalCode") && reader["QSAPostalCode"] != DBNull.Value)
                                shipping.PostalCode = (string)reader["QSAPostalCode"];

                            if (availableFields.Contains("QSACounty") && reader["QSACounty"] != DBNull.Value)
                                shipping.County = (string)reader["QSACounty"];

                            if (availableFields.Contains("QSAPhone") && reader["QSAPhone"] != DBNull.Value)
                                shipping.Phone = (string)reader["QSAPhone"];

                            if (availableFields.Contains("QSAFax") && reader["QSAFax"] != DBNull.Value)
                                shipping.Fax = (string)reader["QSAFax"];

                            if (availableFields.Contains("QSAClientShippingRecordID") && reader["QSAClientShippingRecordID"] != DBNull.Value)
                                shipping.ClientShippingRecordID = (Guid)reader["QSAClientShippingRecordID"];

                            if (availableFields.Contains("QSAAddressOverride") && reader["QSAAddressOverride"] != DBNull.Value)
                                shipping.AddressOverride = Convert.ToBoolean(reader["QSAAddressOverride"]);
                            // The custom fields use ToString, so a non-string column type still
                            // yields text.
                            if (availableFields.Contains("QSACustomField1") && reader["QSACustomField1"] != DBNull.Value)
                                shipping.CustomField1 = reader["QSACustomField1"].ToString();
                            if (availableFields.Contains("QSACustomField2") && reader["QSACustomField2"] != DBNull.Value)
                                shipping.CustomField2 = reader["QSACustomField2"].ToString();
                            if (availableFields.Contains("QSACustomField3") && reader["QSACustomField3"] != DBNull.Value)
                                shipping.CustomField3 = reader["QSACustomField3"].ToString();

                            quote.quoteShippingInfo = shipping;

                            if (availableFields.Contains("FirstOrderDate") && reader["FirstOrderDate"] != DBNull.Value)
                                quote.FirstOrderDate = (DateTime)reader["FirstOrderDate"];

                            if (availableFields.Contains("ChildType") && reader["ChildType"] != DBNull.Value)
                                quote.ChildType = (ChildQuoteTypes)reader["ChildType"];

                            // ClientName, UserName, IncidentNumber and OpportunityID fall back to
                            // the literal "None" when missing or null. Callers see "None" instead
                            // of null or an empty string.
                            if (availableFields.Contains("ClientName") && reader["ClientName"] != DBNull.Value)
                                quote.ClientName = (string)reader["ClientName"];
                            else
                                quote.ClientName = "None";

                            if (availableFields.Contains("UserName") && reader["UserName"] != DBNull.Value)
                                quote.UserName = (string)reader["UserName"];
                            else
                                quote.UserName = "None";


                            if (availableFields.Contains("IncidentNumber") && reader["IncidentNumber"] != DBNull.Value)
                                quote.CustomerEventNumber = (string)reader["IncidentNumber"];
                            else
                                quote.CustomerEventNumber = "None";

                            if (availableFields.Contains("OpportunityID") && reader["OpportunityID"] != DBNull.Value)
                                quote.OpportunityID = (string)reader["OpportunityID"];

                            else
                                quote.OpportunityID = "None";

                            // The outer connection still has this reader open, so the vendor
                            // lookups use their own connection. A new one is opened and disposed
                            // for every row.
                            using (SqlConnection connectionToUse = new SqlConnection(sDataBaseLocation))
                            {
                                connectionToUse.Open();
                                LoadDealerVendorQuotesForSearch(quote, connectionToUse);
                                LoadNonFENMEROVendorInfo(quote, connectionToUse);
                            }

                            // The quote is added only after its vendor details are loaded; an
                            // exception in those loads ends the whole search.
                            lstSearchResult.Add(quote);
                        }
                        #endregion
                    }
                }
            }
            // Returns whatever rows were read. The connection, command and reader are already
            // disposed at this point.
            return lstSearchResult;
        }

        //-----------------------------------------------------------------------
        public override bool LoadQuote(ref clsQuotation oQD, string QuoteNumber)
        {
            // Resolves a quote number to its ID, then loads the full quote through the overload
            // that takes only the quotation.
            bool foundQuote = false;
            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                using (SqlCommand command = new SqlCommand("Select QuoteID from Quotes where QuoteNumber = @QuoteNumber", connection))
                {
                    // The number is sent as VarChar(50), so longer values are cut to fit the
                    // parameter size before matching.
                    SqlParameter param = new SqlParameter("@QuoteNumber", SqlDbType.VarChar, 50);
                    param.Value = QuoteNumber;
                    command.Parameters.Add(param);
                    command.CommandTimeout = CommandTimeOut;
                    command.CommandType = CommandType.Text;

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        #region Reading Data Into Application Objects
                        while (reader.Read())
                        {

                            // When several rows share the number, each one overwrites QuotationID,
                            // so the last row read wins.
                            if (reader["QuoteID"] != DBNull.Value)
                            {
                                // Index 0 is QuoteID, the only column selected.
                                oQD.QuotationID = (Guid)reader[0];
                                foundQuote = true;
                            }
                        }

                        reader.Close();
                        #endregion
                    }
                }
            }
            if (foundQuote)
            {
                // The full load runs after the lookup connection is disposed. When nothing is
                // found, oQD is left unchanged and false is returned.
                LoadQuote(ref oQD);
            }
            return foundQuote;
        }

        //-----------------------------------------------------------------------
        public override DateTime GetShipDate(Guid QuoteID)
        {
            // DateTime.MinValue is the result when the quote has no row or its ship date is null.
            DateTime dtShipDate = DateTime.MinValue;

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                string sql;
                // The quote's schema version decides which column holds the ship date.
                TormeVex.Quotation.QuoteRowSchemaVersions version = GetQuoteSchemaVersion(QuoteID);
                switch (version)
                {
                    case QuoteRowSchemaVersions.Schema_Interim_Version:
                        sql = "Select ShipDate from Quotes where QuoteID = @QuoteID";
                        break;
                    case QuoteRowSchemaVersions.Schema_8a96650f_1ac8_42b3_bed1_87806ff3ef3f:
                        sql = "Select ShipDateSmall from Quotes where QuoteID = @QuoteID";
                        break;
                    default:
                        // Any version other than the two handled throws before a query is sent.
                        throw new Exception("Unhandled schema version " + version.ToString());
                }
                using (SqlCommand command = new SqlCommand(sql, connection))
                {
                    command.Parameters.AddWithValue("@QuoteID", QuoteID);
                    command.CommandTimeout = CommandTimeOut;
                    command.CommandType = CommandType.Text;

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        #region Reading Data Into Application Objects
                        // Only the first row is read. IsDBNull keeps GetDateTime from throwing on
                        // a null date.
                        if (reader.Read() && !reader.IsDBNull(0))
                        {
                            dtShipDate = reader.GetDateTime(0);
                        }

                        reader.Close();
                        connection.Close();
                        #endregion
                    }
                }
            }

            return dtShipDate;
        }

        //-----------------------------------------------------------------------
        public override DateTime GetDateRequested(Guid QuoteID)
        {
            // Unlike GetShipDate, this always reads DateRequestedSmall with no schema version
            // check, and it uses the default command timeout. MinValue is returned when there is
            // no row or the value is null.
            DateTime dtDateRequested = DateTime.MinValue;

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                using (SqlCommand command = new SqlCommand("Select DateRequestedSmall from Quotes Where QuoteID = @QuoteID", connection))
                {
                    // The ID is passed as its string form, so AddWithValue sends a string rather
                    // than a Guid, unlike the other lookups.
                    command.Parameters.AddWithValue("@QuoteID", QuoteID.ToString());
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        #region Reading Data Into Application Objects
                        if (reader.Read() && !reader.IsDBNull(0))
                        {
                            dtDateRequested = reader.GetDateTime(0);
                        }
                        #endregion
                    }
                }
            }

            return dtDateRequested;
        }
	}
}
