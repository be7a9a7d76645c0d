/*
 * Reads lookup lists for the contact tabs from the local SQLite store and never writes to it. Each
 * reader method follows the same steps: it takes m_oLockObject, opens a fresh connection through
 * GetDBConnection, and builds a parameterised command with Command from a flat name/value array.
 * It then copies each row into the list type the server side also returns. The CREATE TABLE
 * strings define the columns these queries read, and nullable columns are checked for DBNull
 * before conversion.
 */
using System;
using System.Collections;
using System.Data.Common;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using TormeVex.Preferences;
using TormeVex.Quotation;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// What the contact tabs read from the local database: the user's clients, the PO header
    /// status codes, the brands and the pricing profiles, as the server keeps them.
    /// </summary>
    public partial class clsDataAccess
    {
        private const string cUsersToClientsTable = "CREATE TABLE IF NOT EXISTS UsersToClients (UserID GUID, ClientID GUID)";
        private const string cPOHeaderStatusCodesTable = "CREATE TABLE IF NOT EXISTS POHeaderStatusCodes (ID INT PRIMARY KEY, Name TEXT)";
        private const string cBrandsTable = "CREATE TABLE IF NOT EXISTS Brands (BrandID INT PRIMARY KEY, DisplayName TEXT, BrandStatus INT)";
        private const string cPricingProfilesTable = "CREATE TABLE IF NOT EXISTS PricingProfiles (ProfileID INT PRIMARY KEY, Name TEXT, StartDate DATETIME, EndDate DATETIME, MarkupType INT, PreferencesXML TEXT)";

        /// <summary>
        /// The user's clients (NameGUID) by name; a manufacturer's are all clients. A client with
        /// no name reads "No Name"; with DisplayIntegrationID a non-empty integration ID follows it
        /// (precedes it with PrependClientIDToClientNameInSearch, as the server data access's list).
        /// </summary>
        public ArrayList GetClientsForUser(Guid UserID, bool bManufacturer, bool DisplayIntegrationID)
        {
            ArrayList clients = new ArrayList();
            // The query is chosen before the lock is taken. Manufacturers get every client, with
            // no join. Other users get only the clients linked to them through UsersToClients.
            string sql = bManufacturer
                ? "SELECT ClientID, ClientName, IntegrationID FROM Clients ORDER BY ClientName"
                : "SELECT Clients.ClientID, ClientName, IntegrationID FROM Clients INNER JOIN UsersToClients ON Clients.ClientID = UsersToClients.ClientID WHERE UsersToClients.UserID = @UserID ORDER BY ClientName";
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command(sql, connection, new object[] { "@UserID", UserID }))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        NameGUID client = new NameGUID { ID = (Guid)reader["ClientID"] };
                        // The as-cast turns a DBNull name into null, which then becomes "No Name".
                        // A client with a name keeps it unchanged.
                        client.Name = reader["ClientName"] as string ?? "No Name";
                        string integrationID = reader["IntegrationID"] as string;
                        if (DisplayIntegrationID && !string.IsNullOrEmpty(integrationID))
                        {
                            // If m_oAppConfig is not that configuration type, the ?. yields null
                            // and the comparison with true is false, so the ID is appended. For
                            // example, a client named Acme with integration ID A12 becomes "A12 -
                            // Acme" when the setting is on and "Acme - A12" otherwise.
                            client.Name = (m_oAppConfig as ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration)?.PrependClientIDToClientNameInSearch == true
                                ? integrationID + " - " + client.Name : client.Name + " - " + integrationID;
                        }
                        clients.Add(client);
                    }
                }
            }
            return clients;
        }

        public POLineItemStatusCodeList GetPOHeaderStatusCodes()
        {
            POLineItemStatusCodeList codes = new POLineItemStatusCodeList();
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT ID, Name FROM POHeaderStatusCodes", connection, new object[0]))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // A DBNull Name becomes null through the as-cast, while ID must be present
                        // or Convert.ToInt32 throws.
                        codes.Add(new POLineItemStatusCode { ID = Convert.ToInt32(reader["ID"]), Name = reader["Name"] as string });
                    }
                }
            }
            return codes;
        }

        /// <summary>The brands by ID; with ActiveBrandsOnly those whose status is Active.</summary>
        public CPBrandList GetAllBrands(bool ActiveBrandsOnly)
        {
            CPBrandList brands = new CPBrandList();
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT BrandID, DisplayName, BrandStatus FROM Brands" + (ActiveBrandsOnly ? " WHERE BrandStatus = @Active" : "") + " ORDER BY BrandID",
                    connection, new object[] { "@Active", (int)BrandStatus.Active }))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Convert.ToString turns a DBNull display name into an empty string rather
                        // than null.
                        CPBrand brand = new CPBrand { BrandID = Convert.ToInt32(reader["BrandID"]), DisplayName = Convert.ToString(reader["DisplayName"]) };
                        // A NULL BrandStatus leaves the brand's default Status, so such brands are
                        // listed but never pass the active-only filter.
                        if (reader["BrandStatus"] != DBNull.Value)
                            brand.Status = (BrandStatus)Convert.ToInt32(reader["BrandStatus"]);
                        brands.Add(brand);
                    }
                }
            }
            return brands;
        }

        /// <summary>The pricing profile with its preferences; null when there is none with that ID.</summary>
        public PricingProfile GetPricingProfile(int ProfileID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT Name, StartDate, EndDate, MarkupType, PreferencesXML FROM PricingProfiles WHERE ProfileID = @ProfileID", connection, new object[] { "@ProfileID", ProfileID }))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    // ProfileID is the table's primary key, so at most one row can match. Only
                    // that row is read.
                    if (!reader.Read())
                        return null;
                    PricingProfile profile = new PricingProfile { ProfileID = ProfileID, Name = reader["Name"] as string };
                    // Each nullable column that holds NULL leaves the matching property at
                    // whatever value a new PricingProfile starts with.
                    if (reader["StartDate"] != DBNull.Value)
                        profile.StartDate = Convert.ToDateTime(reader["StartDate"]);
                    if (reader["EndDate"] != DBNull.Value)
                        profile.EndDate = Convert.ToDateTime(reader["EndDate"]);
                    if (reader["MarkupType"] != DBNull.Value)
                        profile.MarkupType = (MarkupTypes)Convert.ToInt32(reader["MarkupType"]);
                    if (reader["PreferencesXML"] != DBNull.Value)
                        profile.ProfilePreferenceGroups.LoadSerialization((string)reader["PreferencesXML"]);
                    return profile;
                }
            }
        }
    }
}
