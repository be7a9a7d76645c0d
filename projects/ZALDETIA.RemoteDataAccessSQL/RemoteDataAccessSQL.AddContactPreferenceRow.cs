/*
 * Writes and reads contact and server-processing audit data on SQL Server. Contact saves copy a
 * ClientsStruct into a DataRow, turning empty text and zero numbers into NULL, and contact
 * preferences go through a stored procedure on the caller's open connection. Contact search builds
 * one WHERE text from the search list and the user's security rights, runs a COUNT with it to
 * derive the page count, then runs a paged SELECT with the same text on the same connection. The
 * audit readers each open their own connection from sDataBaseLocation and map rows into list
 * objects.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Runtime.Caching;
using System.Security;
using System.Text;
using System.Timers;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.IDataAccess;
using ZALDETIA.IntegrationLog;
using ZALDETIA.User;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		/// <summary>
		/// Runs the stored procedure named by cmdString on pplusConn, which the caller must have
		/// opened and keeps owning; the eight values go in as named parameters and nothing is read
		/// back.
		/// </summary>
		private void AddContactPreferenceRow(string cmdString, SqlConnection pplusConn, Guid contactID, string name, string answerName, string answerValue, string groupName, string headerName, string backendGroupName,
			int brandID)
		{
			SqlCommand cmd = new SqlCommand(cmdString, pplusConn);
			cmd.CommandType = CommandType.StoredProcedure;

			cmd.Parameters.AddWithValue("@ContactID", contactID);
			cmd.Parameters.AddWithValue("@Name", name);
			cmd.Parameters.AddWithValue("@QuestionAnswerName", answerName);
			cmd.Parameters.AddWithValue("@QuestionAnswerValue", answerValue);
			cmd.Parameters.AddWithValue("@GroupName", groupName);
			cmd.Parameters.AddWithValue("@HeaderName", headerName);
			cmd.Parameters.AddWithValue("@BackendGroupName", backendGroupName);
			cmd.Parameters.AddWithValue("@BrandID", brandID);

			cmd.ExecuteNonQuery();
		}

		/// <summary>
		/// Splits a possibly dotted column name on '.', trims each part and bracket-quotes it, so
		/// "Contacts.ShipLastName" becomes "[Contacts].[ShipLastName]" and " ShipCity " becomes
		/// "[ShipCity]"; QuoteIdentifier doubles any ']' inside a part, so "a]b" becomes "[a]]b]".
		/// </summary>
		private static string QuoteOrderByColumn(string column)
		{
			using (SqlCommandBuilder builder = new SqlCommandBuilder())
			{
				return string.Join(".", column.Split('.').Select(part => builder.QuoteIdentifier(part.Trim())));
			}
		}

		/// <summary>
		/// Copies a contact into a row for saving. Empty strings and zero or negative numbers are
		/// stored as NULL, booleans as 0 or 1. Every string member except DisclaimerPreference is
		/// read with .Length unchecked, so each must be non-null or a NullReferenceException stops
		/// the fill partway through.
		/// </summary>
		private void FillContactRow(DataRow myDataRow, ClientsStruct oCD)
		{
			myDataRow["HavePreferences"] = Convert.ToInt32(oCD.HavePreferences);
			// The disclaimer text is compressed with Zip.ZipData before storing; null and empty
			// both become NULL.
			if (oCD.DisclaimerPreference != null && oCD.DisclaimerPreference.Length > 0)
			{
				myDataRow["Disclaimer"] = Zip.ZipData(oCD.DisclaimerPreference);
			}
			else
			{
				myDataRow["Disclaimer"] = DBNull.Value;
			}
			if (oCD.ShipName.Length == 0)
			{
				myDataRow["ShipName"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipName"] = oCD.ShipName;
			}
			if (oCD.ShipAddr1.Length == 0)
			{
				myDataRow["ShipAddr1"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipAddr1"] = oCD.ShipAddr1;
			}
			if (oCD.ShipAddr2.Length == 0)
			{
				myDataRow["ShipAddr2"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipAddr2"] = oCD.ShipAddr2;
			}
			if (oCD.ShipCity.Length == 0)
			{
				myDataRow["ShipCity"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipCity"] = oCD.ShipCity;
			}
			if (oCD.ShipState.Length == 0)
			{
				myDataRow["ShipState"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipState"] = oCD.ShipState;
			}
			if (oCD.ShipZip.Length == 0)
			{
				myDataRow["ShipZip"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipZip"] = oCD.ShipZip;
			}
			if (oCD.ShipPhone.Length == 0)
			{
				myDataRow["ShipPhone"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipPhone"] = oCD.ShipPhone;
			}
			if (oCD.ShipFax.Length == 0)
			{
				myDataRow["ShipFax"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipFax"] = oCD.ShipFax;
			}
			// Only a discount of exactly 0.0 becomes NULL; a negative discount is stored as given.
			if (oCD.ShipDiscount == 0.0)
			{
				myDataRow["ShipDiscount"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipDiscount"] = oCD.ShipDiscount;
			}
			if (oCD.ShipPaymentTerm.Length == 0)
			{
				myDataRow["ShipPaymentTerm"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipPaymentTerm"] = oCD.ShipPaymentTerm;
			}
			myDataRow["CreditHold"] = Convert.ToInt32(oCD.CreditHold);
			if (oCD.IntegrationID.Length == 0)
			{
				myDataRow["IntegrationID"] = DBNull.Value;
			}
			else
			{
				myDataRow["IntegrationID"] = Convert.ToString(oCD.IntegrationID);
			}
			if (oCD.BillName.Length == 0)
			{
				myDataRow["BillName"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillName"] = oCD.BillName;
			}
			if (oCD.BillAddr1.Length == 0)
			{
				myDataRow["BillAddr1"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillAddr1"] = oCD.BillAddr1;
			}
			if (oCD.BillAddr2.Length == 0)
			{
				myDataRow["BillAddr2"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillAddr2"] = oCD.BillAddr2;
			}
			if (oCD.BillCity.Length == 0)
			{
				myDataRow["BillCity"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillCity"] = oCD.BillCity;
			}
			if (oCD.BillState.Length == 0)
			{
				myDataRow["BillState"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillState"] = oCD.BillState;
			}
			if (oCD.BillZip.Length == 0)
			{
				myDataRow["BillZip"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillZip"] = oCD.BillZip;
			}
			if (oCD.BillPhone.Length == 0)
			{
				myDataRow["BillPhone"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillPhone"] = oCD.BillPhone;
			}
			if (oCD.BillFax.Length == 0)
			{
				myDataRow["BillFax"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillFax"] = oCD.BillFax;
			}
			if (oCD.BillCustomerInfo.Length == 0)
			{
				myDataRow["BillCustomerInfo"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillCustomerInfo"] = oCD.BillCustomerInfo;
			}
			if (oCD.ShipCustomerInfo.Length == 0)
			{
				myDataRow["ShipCustomerInfo"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipCustomerInfo"] = oCD.ShipCustomerInfo;
			}
			if (oCD.Lot.Length == 0)
			{
				myDataRow["Lot"] = DBNull.Value;
			}
			else
			{
				myDataRow["Lot"] = oCD.Lot;
			}
			if (oCD.ShipCountry.Length == 0)
			{
				myDataRow["ShipCountry"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipCountry"] = oCD.ShipCountry;
			}
			if (oCD.BillCountry.Length == 0)
			{
				myDataRow["BillCountry"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillCountry"] = oCD.BillCountry;
			}
			if (oCD.ShipCounty.Length == 0)
			{
				myDataRow["ShipCounty"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipCounty"] = oCD.ShipCounty;
			}
			if (oCD.BillCounty.Length == 0)
			{
				myDataRow["BillCounty"] = DBNull.Value;
			}
			else
			{
				myDataRow["BillCounty"] = oCD.BillCounty;
			}
			myDataRow["BillingAsShip"] = Convert.ToInt32(oCD.BillingSameAsShipping);
			// An account ID of 0 means none and is stored as NULL.
			if (oCD.CustAccountID == 0)
			{
				myDataRow["CustAccountID"] = DBNull.Value;
			}
			else
			{
				myDataRow["CustAccountID"] = Convert.ToInt32(oCD.CustAccountID);
			}
			// The brand discount list is serialized and then compressed; an empty list is stored
			// as NULL, and the list itself must be non-null.
			if (oCD.ShipBrandDiscounts.Count == 0)
			{
				myDataRow["ShipBrandDiscountsComp"] = DBNull.Value;
			}
			else
			{
				myDataRow["ShipBrandDiscountsComp"] = Zip.ZipData(oCD.ShipBrandDiscounts.GetSerialization());
			}
			// Written as-is with no NULL mapping, unlike the fields around it.
			myDataRow["ClientDisclaimerID"] = oCD.ClientDisclaimerID;
			// The split phone and fax parts map numbers above zero and non-empty strings through,
			// everything else to NULL; the country code properties go to columns named ...Country,
			// not ...CountryCode.
			if (oCD.BillPhoneNumber > 0)
			{
				myDataRow["BillPhoneNumber"] = oCD.BillPhoneNumber;
			}
			else
			{
				myDataRow["BillPhoneNumber"] = DBNull.Value;
			}
			if (oCD.BillPhoneAreaCode > 0)
			{
				myDataRow["BillPhoneAreaCode"] = oCD.BillPhoneAreaCode;
			}
			else
			{
				myDataRow["BillPhoneAreaCode"] = DBNull.Value;
			}
			if (oCD.BillPhoneCountryCode.Length > 0)
			{
				myDataRow["BillPhoneCountry"] = oCD.BillPhoneCountryCode;
			}
			else
			{
				myDataRow["BillPhoneCountry"] = DBNull.Value;
			}
			if (oCD.BillPhoneExtension.Length > 0)
			{
				myDataRow["BillPhoneExtension"] = oCD.BillPhoneExtension;
			}
			else
			{
				myDataRow["BillPhoneExtension"] = DBNull.Value;
			}

			if (oCD.BillFaxNumber > 0)
			{
				myDataRow["BillFaxNumber"] = oCD.BillFaxNumber;
			}
			else
			{
				myDataRow["BillFaxNumber"] = DBNull.Value;
			}
			if (oCD.BillFaxAreaCode > 0)
			{
				myDataRow["BillFaxAreaCode"] = oCD.BillFaxAreaCode;
			}
			else
			{
				myDataRow["BillFaxAreaCode"] = DBNull.Value;
			}
			if (oCD.BillFaxCountryCode.Length > 0)
			{
				myDataRow["BillFaxCountry"] = oCD.BillFaxCountryCode;
			}
			else
			{
				myDataRow["BillFaxCountry"] = DBNull.Value;
			}
			if (oCD.BillFaxExtension.Length > 0)
			{
				myDataRow["BillFaxExtension"] = oCD.BillFaxExtension;
			}
			else
			{
				myDataRow["BillFaxExtension"] = DBNull.Value;
			}
			if (oCD.ShipPhoneNumber > 0)
			{
				myDataRow["ShipPhoneNumber"] = oCD.ShipPhoneNumber;
			}
			else
			{
				myDataRow["ShipPhoneNumber"] = DBNull.Value;
			}
			if (oCD.ShipPhoneAreaCode > 0)
			{
				myDataRow["ShipPhoneAreaCode"] = oCD.ShipPhoneAreaCode;
			}
			else
			{
				myDataRow["ShipPhoneAreaCode"] = DBNull.Value;
			}
			if (oCD.ShipPhoneCountryCode.Length > 0)
			{
				myDataRow["ShipPhoneCountry"] = oCD.ShipPhoneCountryCode;
			}
			else
			{
				myDataRow["ShipPhoneCountry"] = DBNull.Value;
			}
			if (oCD.ShipPhoneExtension.Length > 0)
			{
				myDataRow["ShipPhoneExtension"] = oCD.ShipPhoneExtension;
			}
			else
			{
				myDataRow["ShipPhoneExtension"] = DBNull.Value;
			}

			if (oCD.ShipFaxNumber > 0)
			{
				myDataRow["ShipFaxNumber"] = oCD.ShipFaxNumber;
			}
			else
			{
				myDataRow["ShipFaxNumber"] = DBNull.Value;
			}
			if (oCD.ShipFaxAreaCode > 0)
			{
				myDataRow["ShipFaxAreaCode"] = oCD.ShipFaxAreaCode;
			}
			else
			{
				myDataRow["ShipFaxAreaCode"] = DBNull.Value;
			}
			if (oCD.ShipFaxCountryCode.Length > 0)
			{
				myDataRow["ShipFaxCountry"] = oCD.ShipFaxCountryCode;
			}
			else
			{
				myDataRow["ShipFaxCountry"] = DBNull.Value;
			}
			if (oCD.ShipFaxExtension.Length > 0)
			{
				myDataRow["ShipFaxExtension"] = oCD.ShipFaxExtension;
			}
			else
			{
				myDataRow["ShipFaxExtension"] = DBNull.Value;
			}
			if (oCD.ShipLastName.Length > 0)
			{
				myDataRow["ShipLastName"] = oCD.ShipLastName;
			}
			else
			{
				myDataRow["ShipLastName"] = DBNull.Value;
			}
			if (oCD.ShipFirstName.Length > 0)
			{
				myDataRow["ShipFirstName"] = oCD.ShipFirstName;
			}
			else
			{
				myDataRow["ShipFirstName"] = DBNull.Value;
			}
			if (oCD.ShipEmail.Length > 0)
			{
				myDataRow["ShipEmail"] = oCD.ShipEmail;
			}
			else
			{
				myDataRow["ShipEmail"] = DBNull.Value;
			}
			// Stored as a byte, so a status outside 0 to 255 makes Convert.ToByte throw.
			myDataRow["Status"] = Convert.ToByte(oCD.Status);

			if (oCD.ContactExtraField1.Length > 0)
			{
				myDataRow["ExtraField1"] = oCD.ContactExtraField1;
			}
			else
			{
				myDataRow["ExtraField1"] = DBNull.Value;
			}

			if (oCD.ContactExtraField2.Length > 0)
			{
				myDataRow["ExtraField2"] = oCD.ContactExtraField2;
			}
			else
			{
				myDataRow["ExtraField2"] = DBNull.Value;
			}

			if (oCD.ContactExtraField3.Length > 0)
			{
				myDataRow["ExtraField3"] = oCD.ContactExtraField3;
			}
			else
			{
				myDataRow["ExtraField3"] = DBNull.Value;
			}

			// Set last updated date
			myDataRow["LastUpdated"] = GetServerTime().ToString("yyyy-MM-dd HH:mm:ss");
		}

		/// <summary>
		/// No paging (page and size 0) and no order column, so results come sorted by ShipLastName
		/// ascending; tmp takes maxPage, which stays 1 because it is only set while paging.
		/// </summary>
		public override ClientsStructSearchResultList PerformContactSearch(NameValue.SqlSearchList searchList)
		{
			int tmp = 1;

			return PerformContactSearch(searchList, 0, 0, null, true, ref tmp);
		}

		/// <summary>
		/// Runs a COUNT and then a SELECT on one connection, both sharing one WHERE text. Paging is
		/// on only when currentPage and contactsPerPage are both positive; then maxPage is set to
		/// the page count. currentPage is clamped locally, so the caller's value is unchanged.
		/// Returns an empty list when nothing matches.
		/// </summary>
		public override ClientsStructSearchResultList PerformContactSearch(NameValue.SqlSearchList searchList, int currentPage, int contactsPerPage, string orderBy, bool ascending, ref int maxPage)
		{
			ClientsStructSearchResultList csrl = new ClientsStructSearchResultList();

			using (SqlConnection pplusConn = GetSqlConnection())
			{
				// Check if the user wants to see all contacts
				string userSecurity = GetUserSecurity();
				// SeeAllContacts lifts every user filter; SeeAllContactsForAssociatedClients alone
				// limits results to contacts of clients linked to the user; with neither, only
				// contacts whose own UserID is the user's are seen.
				bool bAllAssociatedContacts = UserSecurityParser.ValidateSecurity(userSecurity, "SeeAllContactsForAssociatedClients");
				bool bAllContacts = UserSecurityParser.ValidateSecurity(userSecurity, "SeeAllContacts");

				bool bIsPaging = false;
				bool bIsFirstPage = false;
				// A zero or negative page or page size turns paging off and returns every matching
				// row.
				if (currentPage > 0 && contactsPerPage > 0)
				{
					bIsPaging = true;
				}
				if (bIsPaging == true && currentPage == 1)
				{
					bIsFirstPage = true;
				}

				StringBuilder stmt = new StringBuilder();

				StringBuilder searchParameters = new StringBuilder();
				bool bWhereIsFirst = true;

				// WHERE is always written because the status clause below always follows, so the
				// statement never ends with an empty WHERE.
				searchParameters.Append(" WHERE ");

				if (searchList.Count > 0)
				{
					// Each search term becomes one predicate, ANDed with the others in list order.
					foreach (NameValue.SqlSearch search in searchList)
					{
						if (bWhereIsFirst == false)
						{
							searchParameters.Append(" AND ");
						}
						else
						{
							bWhereIsFirst = false;
						}
						//
						//REMINDER: Do not cast search to String.  If a Wildcard search is performed, it will cast the result to a Wildcard, which will show all results.
						string sSearch = SQLHelper.MakeSQLStatementForWCSearchWithSQLWCSupport(search.Search);

						// Chooses LIKE or = from the converted search text, so wildcard input gets
						// LIKE and plain input an exact match.
						if (SQLHelper.NeedsLikeClause(sSearch))
						{
							searchParameters.Append(search.FieldName + " LIKE ");
						}
						else
						{
							searchParameters.Append(search.FieldName + " = ");
						}

						// Int values go in bare, string values inside single quotes; any other
						// field type throws before either query runs.
						if (search.FieldType == typeof(int))
						{
							searchParameters.Append(sSearch);
						}
						else if (search.FieldType == typeof(string))
						{
							searchParameters.Append("'" + sSearch + "'");
						}
						else
						{
							throw new Exception("Unhandled search type of " + search.FieldType.ToString() + " found.");
						}
					}
				}

				// The user filter depends only on the rights; bWhereIsFirst decides whether it
				// needs a leading AND. If SeeAllContacts is granted, no branch matches and no user
				// filter is added.
				if (bWhereIsFirst == true && bAllContacts == false && bAllAssociatedContacts == false)
				{
					searchParameters.Append(" Contacts.UserID = '" + gUserID.ToString() + "'");
					bWhereIsFirst = false;
				}
				else if (bAllContacts == false && bAllAssociatedContacts == false)
				{
					searchParameters.Append(" AND Contacts.UserID = '" + gUserID.ToString() + "'");
				}
				else if (bWhereIsFirst == true && bAllContacts == false && bAllAssociatedContacts == true)
				{
					searchParameters.Append(" UsersToClients.UserID = '" + gUserID.ToString() + "'");
					bWhereIsFirst = false;
				}
				else if (bAllContacts == false && bAllAssociatedContacts == true)
				{
					searchParameters.Append(" AND UsersToClients.UserID = '" + gUserID.ToString() + "'");
				}

				// Only active contacts are listed: Status 0 or NULL. After this step bWhereIsFirst
				// is always false.
				if (bWhereIsFirst == true)
				{
					searchParameters.Append(" (Contacts.Status = 0 OR Contacts.Status is NULL)");
					bWhereIsFirst = false;
				}
				else
				{
					searchParameters.Append(" AND (Contacts.Status = 0 OR Contacts.Status is NULL)");
				}

				// Stays -1 only if the count query returns no row.
				int maxContacts = -1;

				// Uses the same joins and WHERE text as the SELECT below, so it counts the same
				// filtered contacts.
				stmt.Append("SELECT COUNT(*) as MaxContacts FROM Contacts ");

				if (bAllAssociatedContacts == true && bAllContacts == false)
				{
					stmt.Append(" INNER JOIN ContactsToClients ON Contacts.ContactID = ContactsToClients.ContactID ");
					stmt.Append(" INNER JOIN UsersToClients ON ContactsToClients.ClientID = UsersToClients.ClientID ");
				}

				stmt.Append(searchParameters);

				SqlCommand cmd = new SqlCommand(stmt.ToString(), pplusConn);
				cmd.CommandType = System.Data.CommandType.Text;

				using (SqlDataReader myReader = cmd.ExecuteReader())
				{
					while (myReader.Read())
					{
						// A NULL count is taken as 1.
						maxContacts = (myReader["MaxContacts"] != System.DBNull.Value ? (int)myReader["MaxContacts"] : 1);
						if (bIsPaging == true)
						{
							// Ceiling division: 45 contacts at 20 per page gives (45 + 19) / 20 =
							// 3 pages.
							maxPage = (maxContacts + contactsPerPage - 1) / contactsPerPage;
						}
					}
				}

				stmt = new StringBuilder();

				// Page 1 needs only a TOP in the requested order.
				if (bIsFirstPage == true)
				{
					stmt.Append("SELECT DISTINCT TOP " + contactsPerPage.ToString());
				}
				else if (bIsPaging == true)
				{
					// Later pages nest three queries: the inner takes the first currentPage × size
					// rows in order, the middle takes the last of those by reversing the order,
					// the outer restores it. Page 3 of size 20: inner TOP 60, middle TOP 20 in
					// reverse gives rows 41–60.
					if (((currentPage - 1) * contactsPerPage) + contactsPerPage > maxContacts)
					{
						// When the page runs past the end, the page is clamped to the last one and
						// the middle TOP is reduced to the rows left there. With 45 contacts, size
						// 20 and page 5 requested: page becomes 3, diffContacts = 45 − 40 = 5,
						// inner TOP 60, so rows 41–45 come back.
						currentPage = Math.Min(currentPage, Math.Max(1, maxPage));
						int diffContacts = maxContacts - (((currentPage - 2) * contactsPerPage) + contactsPerPage);
						stmt.Append("SELECT * FROM ( SELECT TOP " + diffContacts.ToString() + " * FROM ( SELECT DISTINCT TOP " + ((currentPage - 1) * contactsPerPage + contactsPerPage).ToString());
					}
					else
					{
						stmt.Append("SELECT * FROM ( SELECT TOP " + contactsPerPage.ToString() + " * FROM ( SELECT DISTINCT TOP " + ((currentPage - 1) * contactsPerPage + contactsPerPage).ToString());
					}
				}
				else
				{
					// Without paging every matching contact is returned.
					stmt.Append("SELECT DISTINCT");
				}

				//
				//The selection statement does not return everything that SearchList supports.  This should cover what they are showing on the interface.
				//

				stmt.Append(" contacts.ContactID, contacts.ShipName, contacts.ShipFirstName, contacts.ShipLastName, contacts.ShipAddr1, contacts.ShipAddr2, ");

				// These columns are the only ones read back into ClientsStructSearchResult below;
				// a column read there must be listed here.
				stmt.Append(" contacts.ShipCity, contacts.ShipState, contacts.ShipZip, contacts.ShipPhone, contacts.ShipFax, ");

				stmt.Append(" contacts.BillName, contacts.BillAddr1, contacts.BillAddr2, contacts.BillCity, contacts.BillZip, contacts.BillState, contacts.BillPhone, contacts.BillFax ");

				stmt.Append(" FROM Contacts");

				// Same joins as the count query, so both apply the associated-clients filter
				// alike.
				if (bAllAssociatedContacts == true && bAllContacts == false)
				{
					stmt.Append(" INNER JOIN ContactsToClients ON Contacts.ContactID = ContactsToClients.ContactID ");
					stmt.Append(" INNER JOIN UsersToClients ON ContactsToClients.ClientID = UsersToClients.ClientID ");
				}

				stmt.Append(searchParameters);

				// The caller's order column is bracket-quoted before it is placed in any ORDER BY,
				// including those that close the paging subqueries.
				if (!string.IsNullOrEmpty(orderBy))
				{
					orderBy = QuoteOrderByColumn(orderBy);
				}

				if (!string.IsNullOrEmpty(orderBy))
				{
					stmt.Append(" ORDER BY " + orderBy);
				}
				else
				{
					// Without an order column, results sort by ShipLastName.
					stmt.Append(" ORDER BY ShipLastName");
				}

				if (ascending == true)
				{
					stmt.Append(" ASC");
				}
				else
				{
					stmt.Append(" DESC");
				}

				// Closes the paging subqueries: the middle one sorts opposite to the requested
				// direction to pick the page's rows from the end, the outer one sorts them back.
				if (bIsPaging == true && bIsFirstPage == false)
				{
					if (!string.IsNullOrEmpty(orderBy))
					{
						stmt.Append(" ) subquery ORDER BY " + orderBy);

						if (ascending == true)
						{
							stmt.Append(" DESC");
						}
						else
						{
							stmt.Append(" ASC");
						}

						stmt.Append(" ) subquery2 ORDER BY " + orderBy);

						if (ascending == true)
						{
							stmt.Append(" ASC");
						}
						else
						{
							stmt.Append(" DESC");
						}
					}
					else
					{
						stmt.Append(" ) subquery ORDER BY ShipLastName DESC ) subquery2 ORDER BY ShipLastName ASC");
					}
				}

				// Reuses the connection; the first reader is already closed by its using block,
				// which a connection without MARS needs before running another command.
				cmd = new SqlCommand(stmt.ToString(), pplusConn);
				cmd.CommandType = System.Data.CommandType.Text;

				using (SqlDataReader myReader = cmd.ExecuteReader())
				{
					while (myReader.Read())
					{
						// NULL text columns become null members; ContactID is cast directly, so a
						// NULL there would throw.
						ClientsStructSearchResult csr = new ClientsStructSearchResult();

						csr.ContactID = (Guid)myReader["ContactID"];
						csr.ShipName = myReader["ShipName"] != System.DBNull.Value ? (string)myReader["ShipName"] : null;
						csr.ShipFirstName = myReader["ShipFirstName"] != System.DBNull.Value ? (string)myReader["ShipFirstName"] : null;
						csr.ShipLastName = myReader["ShipLastName"] != System.DBNull.Value ? (string)myReader["ShipLastName"] : null;
						csr.ShipAddress1 = myReader["ShipAddr1"] != System.DBNull.Value ? (string)myReader["ShipAddr1"] : null;
						csr.ShipAddress2 = myReader["ShipAddr2"] != System.DBNull.Value ? (string)myReader["ShipAddr2"] : null;
						csr.ShipCity = myReader["ShipCity"] != System.DBNull.Value ? (string)myReader["ShipCity"] : null;
						csr.ShipState = myReader["ShipState"] != System.DBNull.Value ? (string)myReader["ShipState"] : null;
						csr.ShipPotalCode = myReader["ShipZip"] != System.DBNull.Value ? (string)myReader["ShipZip"] : null;
						csr.ShipPhone = myReader["ShipPhone"] != System.DBNull.Value ? (string)myReader["ShipPhone"] : null;
						csr.ShipFax = myReader["ShipFax"] != System.DBNull.Value ? (string)myReader["ShipFax"] : null;
						csr.BillName = myReader["BillName"] != System.DBNull.Value ? (string)myReader["BillName"] : null;
						csr.BillAddress1 = myReader["BillAddr1"] != System.DBNull.Value ? (string)myReader["BillAddr1"] : null;
						csr.BillAddress2 = myReader["BillAddr2"] != System.DBNull.Value ? (string)myReader["BillAddr2"] : null;
						csr.BillCity = myReader["BillCity"] != System.DBNull.Value ? (string)myReader["BillCity"] : null;
						csr.BillState = myReader["BillState"] != System.DBNull.Value ? (string)myReader["BillState"] : null;
						csr.BillPotalCode = myReader["BillZip"] != System.DBNull.Value ? (string)myReader["BillZip"] : null;
						csr.BillPhone = myReader["BillPhone"] != System.DBNull.Value ? (string)myReader["BillPhone"] : null;
						csr.BillFax = myReader["BillFax"] != System.DBNull.Value ? (string)myReader["BillFax"] : null;

						csrl.Add(csr);
					}
				}
			}

			return csrl;
		}

		/// <summary>
		/// Passes no search, so every audit entry is returned, newest first.
		/// </summary>
		public override ServerProcessingAuditList GetAllServerProcessingAuditEntries()
		{
			return GetAllServerProcessingAuditEntries(null);
		}

		/// <summary>
		/// Lists the detail rows of one audit entry, oldest first, on a connection opened from
		/// sDataBaseLocation. The left join supplies the line number only when the line item master
		/// row still exists; otherwise LineItemMasterNumber keeps its default. LineItemMasterID is
		/// cast directly and must be non-null.
		/// </summary>
		public override ServerProcessingAuditDetailList GetAllServerProcessingAuditDetailEntries(Guid ParentID)
		{
			ServerProcessingAuditDetailList auditList = new ServerProcessingAuditDetailList();
			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = sDataBaseLocation;
				conn.Open();

				using (SqlCommand cmd = new SqlCommand("select ID, ServerProcessingAuditDetail.LineItemMasterID, AuditAction, ProcessDate, lineitemmaster.LineNumber from ServerProcessingAuditDetail left outer join lineitemmaster on lineitemmaster.lineitemmasterid = ServerProcessingAuditDetail.lineitemmasterid where parentid = '" + ParentID.ToString() + "' order by ProcessDate", conn))
				{
					using (SqlDataReader dataset = cmd.ExecuteReader())
					{
						while (dataset.Read())
						{
							ServerProcessingAuditDetail detail = new ServerProcessingAuditDetail();
							detail.Action = (int)dataset["AuditAction"];
							detail.ID = (Guid)dataset["ID"];
							detail.LineItemMasterID = (Guid)dataset["LineItemMasterID"];
							detail.ParentID = ParentID;
							detail.ProcessDate = (DateTime)dataset["ProcessDate"];
							if (dataset["LineNumber"] != System.DBNull.Value)
							{
								detail.LineItemMasterNumber = (int)dataset["LineNumber"];
							}
							auditList.Add(detail);
						}
					}
				}
			}
			return auditList;
		}

		/// <summary>
		/// Lists the messages of one audit entry, oldest first. Columns are read by position, so
		/// the select list's order must match the ordinals used below.
		/// </summary>
		public override ServerProcessingAuditMessageList GetAllServerProcessingAuditMessages(Guid ParentID)
		{
			ServerProcessingAuditMessageList messageList = new ServerProcessingAuditMessageList();
			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = sDataBaseLocation;
				conn.Open();

				using (SqlCommand cmd = new SqlCommand("select ID, Message, ActionTime, ProcessDate from ServerProcessingAuditMessages where AuditFK = '" + ParentID.ToString() + "' order by ProcessDate", conn))
				{
					using (SqlDataReader dataset = cmd.ExecuteReader())
					{
						while (dataset.Read())
						{
							ServerProcessingAuditMessage message = new ServerProcessingAuditMessage();
							// ID is read as a 64-bit integer, and Message with GetString, which
							// throws on a NULL message.
							message.ID = dataset.GetInt64(0);
							message.ParentID = ParentID;
							message.Message = dataset.GetString(1);
							if (!dataset.IsDBNull(2))
							{
								message.Time = dataset.GetDouble(2);
							}
							else
							{
								// -1 marks a message with no ActionTime.
								message.Time = -1;
							}
							message.ProcessDate = dataset.GetDateTime(3);
							messageList.Add(message);
						}
					}
				}
			}
			return messageList;
		}

		/// <summary>
		/// A null search returns every entry newest first. Otherwise MaxRecords above zero adds a
		/// TOP, and the date range, log type and message filters are each added only when set,
		/// joined with where or and as whereAdded tracks.
		/// </summary>
		public override ServerProcessingAuditList GetAllServerProcessingAuditEntries(ServerProcessingAuditSearch search)
		{
			ServerProcessingAuditList auditList = new ServerProcessingAuditList();
			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = sDataBaseLocation;
				conn.Open();
				string query;
				if (search == null)
				{
					query = "select ServerProcessingAudit.*, Quotes.QuoteNumber from ServerProcessingAudit left outer join quotes on quotes.quoteid = ServerProcessingAudit.quoteid order by ProcessDate desc";
				}
				else
				{
					bool whereAdded = false;
					if (search.MaxRecords > 0)
					{
						query = "select top " + search.MaxRecords.ToString();
					}
					else
					{
						query = "select";
					}
					query += " ServerProcessingAudit.*, Quotes.QuoteNumber from ServerProcessingAudit left outer join quotes on quotes.quoteid = ServerProcessingAudit.quoteid";
					// The range applies only when both ends are set; one date alone is ignored.
					// Both ends are inclusive and formatted to the second.
					if (search.CreationDateEnd != DateTime.MinValue && search.CreationDateStart != DateTime.MinValue)
					{
						if (!whereAdded)
						{
							query += " where ";
							whereAdded = true;
						}
						else
						{
							query += " and ";
						}
						query += " ProcessDate >= '" + search.CreationDateStart.ToString("yyyy-MM-dd HH:mm:ss") + "' and ProcessDate <= '" + search.CreationDateEnd.ToString("yyyy-MM-dd HH:mm:ss") + "'";
					}
					// -1 or lower means any action.
					if (search.LogType > -1)
					{
						if (!whereAdded)
						{
							query += " where ";
							whereAdded = true;
						}
						else
						{
							query += " and ";
						}
						query += " ProcessAction = " + search.LogType.ToString();
					}
					// Blank or whitespace-only text adds no filter; otherwise SearchString
					// converts the text before it goes into LIKE.
					if (search.Message != null && search.Message.Trim().Length > 0)
					{
						if (!whereAdded)
						{
							query += " where ";
							whereAdded = true;
						}
						else
						{
							query += " and ";
						}
						query += " Message like '" + SearchString(search.Message) + "'";
					}
					query += " order by ProcessDate desc";
				}

				using (SqlCommand cmd = new SqlCommand(query, conn))
				{
					using (SqlDataReader dataset = cmd.ExecuteReader())
					{
						while (dataset.Read())
						{
							// FillServerAuditLogSearchObject maps each row, including the joined
							// QuoteNumber, which is NULL when no quote matches.
							auditList.Add(FillServerAuditLogSearchObject(dataset));
						}
					}
				}
			}
			return auditList;
		}

		/// <summary>
		/// Passes no search, so every integration log entry is returned.
		/// </summary>
		public override IntegrationLog.IntegrationLogList GetAllIntegrationLogEntries()
		{
			return GetAllIntegrationLogEntries(null);
		}
	}
}
