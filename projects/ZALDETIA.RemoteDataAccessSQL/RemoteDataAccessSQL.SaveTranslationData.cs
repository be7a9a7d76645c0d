/*
 * Reads and writes three kinds of data in SQL Server: per-language translation rows, pricing
 * profiles with their user and client associations, and product tree overlay image rules.
 * Translation rows live in a table named after a base table plus the suffix "Translations" and are
 * keyed by caller-supplied key columns plus an LCID column. The translation saves select the
 * matching row, edit it or create one, then let SqlCommandBuilder generate the INSERT or UPDATE.
 * Most writes finish by stamping users on the same connection, either through
 * UpdateUsersLastServerUpdate or through the pricing-profile stored procedure. Only
 * SaveTranslationData runs inside a TransactionScope, and every method runs commands on the
 * connection from GetSqlConnection without opening it, so that method must return an open
 * connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Runtime.Caching;
using TormeVex;
using System.Globalization;
using TormeVex.Quotation;
using TormeVex.Preferences;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        #region ZALDETIA.IDataAccess.ARemoteDataAccess Abstract Function Overides
        #region Translations
        /// <summary>
        /// Upserts one translation row per row of data for the given culture, then deletes every
        /// translation row whose translation columns are all empty. Any exception is rethrown, so
        /// the method either returns true or throws. The transaction is then rolled back because
        /// Complete is never reached.
        /// </summary>
        public override bool SaveTranslationData(string Table, DataTable data, List<string> KeyColumns, List<string> TranslationColumns, CultureInfo CultureInfo)
        {
            bool result = false;
            // The scope is created before the connection, so the connection enlists in it. The
            // per-row upserts, the cleanup delete and the user stamp then commit or roll back
            // together.
            using (System.Transactions.TransactionScope t = new System.Transactions.TransactionScope())
            {
                using (SqlConnection conn = GetSqlConnection())
                {
                    try
                    {
                        // For example, Table "Features" maps to the table "FeaturesTranslations".
                        string sqlTable = string.Format("{0}Translations", Table);
                        string sqlString;

                        foreach (DataRow sourceRow in data.Rows)
                        {
                            sqlString = string.Format("SELECT * FROM {0} WHERE ", sqlTable);
                            bool first = true;
                            // A new command is built for each source row, because the key
                            // parameters @Key0, @Key1 and so on are added again for every row and
                            // would clash on a reused command.
                            SqlCommand selectCommand = new SqlCommand();
                            int keyIndex = 0;
                            foreach (string keyColumn in KeyColumns)
                            {
                                if (!first)
                                {
                                    sqlString += " And ";
                                }
                                // Parameters are numbered by key position. With KeyColumns ["ID",
                                // "ID2"] the text becomes "FeaturesTranslations.ID = @Key0 And
                                // FeaturesTranslations.ID2 = @Key1", and both values are sent as
                                // strings through ToString.
                                string parameterName = "@Key" + keyIndex++;
                                sqlString += string.Format("{0}.{1} = {2}", sqlTable, keyColumn, parameterName);
                                selectCommand.Parameters.AddWithValue(parameterName, sourceRow[keyColumn].ToString());
                                first = false;
                            }
                            // The culture's LCID is written into the text as a quoted literal, for
                            // example '1033' for en-US. KeyColumns must not be empty, or the text
                            // right after WHERE would begin with AND.
                            sqlString += string.Format(" AND {0}.LCID='{1}'", sqlTable, CultureInfo.LCID);
                            selectCommand.CommandText = sqlString;
                            selectCommand.Connection = conn;

                            DataSet ds = new DataSet();
                            // The adapter keeps this select as its SelectCommand, and the command
                            // builder below derives the INSERT and UPDATE statements from it.
                            SqlDataAdapter da = new SqlDataAdapter(selectCommand);
                            new SqlCommandBuilder(da);
                            da.Fill(ds, sqlTable);

                            DataRow row;
                            bool newRow = false;
                            // Only the first matching row is edited. Any further rows with the
                            // same keys and LCID are loaded but left unchanged.
                            if (ds.Tables[sqlTable].Rows.Count > 0)
                            {
                                row = ds.Tables[sqlTable].Rows[0];
                            }
                            else
                            {
                                // A new translation row takes the key values from the source row
                                // as they are, unlike the lookup, which compared them as strings.
                                // It is tagged with this culture's LCID.
                                row = ds.Tables[sqlTable].NewRow();
                                foreach (string keyColumn in KeyColumns)
                                {
                                    row[keyColumn] = sourceRow[keyColumn];
                                }
                                row["LCID"] = CultureInfo.LCID;
                                newRow = true;
                            }

                            // Translation values are copied even when they are null or empty. Rows
                            // that end up fully empty are removed by the delete after the loop.
                            foreach (string column in TranslationColumns)
                            {
                                row[column] = sourceRow[column];
                            }

                            // NewRow only creates a detached row. Adding it to the table marks it
                            // Added, so Update sends an INSERT, while an edited existing row is
                            // Modified and gets an UPDATE.
                            if (newRow)
                            {
                                ds.Tables[sqlTable].Rows.Add(row);
                            }

                            // SqlCommandBuilder needs the selected columns to include a primary
                            // key or unique column. Without one, GetUpdateCommand throws
                            // InvalidOperationException.
                            SqlCommandBuilder cb = new SqlCommandBuilder(da);
                            da.UpdateCommand = cb.GetUpdateCommand();
                            da.Update(ds, sqlTable);

                        }
                        
                        // Remove empty columns.
                        string sqlString2 = string.Format("DELETE FROM {0} WHERE ", sqlTable);
                        // Builds "DELETE FROM T WHERE  (A IS NULL OR A='') AND  (B IS NULL OR
                        // B='')". It removes rows across every key and LCID in the table, not only
                        // those saved above. TranslationColumns must not be empty, or nothing
                        // follows WHERE.
                        bool first2 = true;
                        foreach (string column in TranslationColumns)
                        {
                            if (!first2)
                            {
                                sqlString2 += " AND ";
                            }
                            sqlString2 += string.Format(" ({0} IS NULL OR {0}='')", column);
                            first2 = false;
                        }
                        // Runs on the same enlisted connection, so the delete is part of the same
                        // transaction as the upserts.
                        SqlCommand sqlCmd2 = new SqlCommand(sqlString2, conn);
                        sqlCmd2.ExecuteNonQuery();

                        // The user stamp is also inside the transaction, so it rolls back if
                        // anything before Complete throws.
                        UpdateUsersLastServerUpdate(conn);

                        // Complete only marks the scope to commit. The commit itself happens when
                        // the scope is disposed, after the connection's using block has closed.
                        t.Complete();
                        result = true;
                    }
                    catch (Exception)
                    {
                        throw;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns true when the table has at least one row. COUNT(*) comes back as an int, so the
        /// direct cast holds, and the table name goes into the text as given.
        /// </summary>
        public override bool IsTableNeedExport(string Table)
        {
            int tableCount = 0;
            string ql = string.Format("SELECT Count(*) FROM {0}", Table);
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand(ql, conn))
                {
                    comm.CommandType = System.Data.CommandType.Text;
                    tableCount = (int)comm.ExecuteScalar();
                }
            }
            return tableCount > 0;
        }

        /// <summary>
        /// Joins the base table to its translations for one culture and returns one row per base
        /// row. For Table "Features", KeyColumns ["ID"] and TranslationColumns ["Name"], the query
        /// is "SELECT Features.Name AS DefaultName, FeaturesTranslations.Name,
        /// FeaturesTranslations.LCID, Features.ID FROM Features LEFT OUTER JOIN
        /// FeaturesTranslations ON Features.ID = FeaturesTranslations.ID AND
        /// FeaturesTranslations.LCID = '1033' WHERE 1 = 1".
        /// </summary>
        public override DataTable GetDataTableFromSQL(string Table, List<string> KeyColumns, List<string> TranslationColumns, CultureInfo culture)
        {
            StringBuilder strBldg = new StringBuilder();
            string translationsSqlTable = string.Format("{0}Translations", Table);

            strBldg.Append("SELECT ");
            // Although the loop variable is named keyColumn, this loop walks TranslationColumns
            // and emits the base table's text as Default<column>.
            foreach (string keyColumn in TranslationColumns)
            {
                strBldg.AppendFormat("{0}.{1} AS Default{1}, ", Table, keyColumn);
            }

            foreach (string valueColumn in TranslationColumns)
            {
                strBldg.AppendFormat("{0}.{1}, ", translationsSqlTable, valueColumn);
            }

            // LCID and the translated columns come from the outer-joined table, so they are null
            // for base rows that have no translation in this culture.
            strBldg.AppendFormat("{0}.LCID, ", translationsSqlTable);

            // Every earlier select item ends with ", ", so only the last key column is left
            // without a trailing comma. This requires KeyColumns to be non-empty.
            for (int index = 0; index < KeyColumns.Count; index++)
            {
                strBldg.AppendFormat("{0}.{1}", Table, KeyColumns[index]);
                if (index != KeyColumns.Count - 1)
                {
                    strBldg.Append(", ");
                }
            }

            strBldg.AppendFormat(" FROM {0} LEFT OUTER JOIN {1} ON ", Table, translationsSqlTable);
            bool first = true;
            foreach (string keyColumn in KeyColumns)
            {
                if (!first)
                {
                    strBldg.Append(" And ");
                }
                strBldg.AppendFormat("{0}.{1} = {2}.{1}", Table, keyColumn, translationsSqlTable);
                first = false;
            }

            // The LCID filter is part of the LEFT JOIN condition, so a base row that has a
            // translation only in another language is still returned with null translation columns.
            strBldg.AppendFormat(" AND {0}.LCID = '{1}' WHERE 1 = 1", translationsSqlTable, culture.LCID);

            // Only when Table is the name of the Features enum member are rows further limited to
            // Status null or 0. The WHERE 1 = 1 above lets this condition be appended with a plain
            // AND.
            if (Table == TranslationTables.Features.ToString())
            {
                strBldg.Append(" AND (Status is NULL OR Status = 0)");
            }

            DataSet ds = new DataSet();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand(strBldg.ToString(), conn))
                {
                    comm.CommandType = System.Data.CommandType.Text;
                    SqlDataAdapter da = new SqlDataAdapter(comm);
                    // AddWithKey copies primary key information into the returned table's schema,
                    // so callers can look up its rows by key.
                    da.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
                    da.Fill(ds, "TranslationEdit");
                }
            }
            return ds.Tables["TranslationEdit"];
        }

        /// <summary>
        /// Saves one edited cell from a grid-shaped row with columns ID, ID2, ID3 and so on, FIELD,
        /// and "&lt;ENGLISH NAME&gt; VALUE". For a culture whose EnglishName is "French (France)",
        /// the value column read is "FRENCH (FRANCE) VALUE".
        /// </summary>
        public override void SaveRowToDatabase(string Table, List<string> KeyColumns, List<string> TranslationColumns, DataRow row, CultureInfo culture)
        {
            string idColumn = "ID";
            string fieldColumn = "FIELD";
            string tableName = "TranslationEdit";
            string valueColumn = culture.EnglishName.ToUpper() + " VALUE";

            StringBuilder strBldg = new StringBuilder();
            List<SqlParameter> keyParameters = new List<SqlParameter>();
            string translationsSqlTable = string.Format("{0}Translations", Table);
            strBldg.AppendFormat("SELECT * FROM {0} WHERE ", translationsSqlTable);
            // Key positions map to row columns as follows: index 0 reads "ID", index 1 reads
            // "ID2", index 2 reads "ID3". No "ID1" column is ever read.
            for (int index = 0; index < KeyColumns.Count; index++)
            {
                string parameterName = "@Key" + index;
                if (index == 0)
                {
                    strBldg.AppendFormat("{0}.{1} = {2}", translationsSqlTable, KeyColumns[index], parameterName);
                    keyParameters.Add(new SqlParameter(parameterName, row[idColumn].ToString()));
                }
                else
                {
                    strBldg.AppendFormat(" And {0}.{1} = {2}", translationsSqlTable, KeyColumns[index], parameterName);
                    keyParameters.Add(new SqlParameter(parameterName, row[string.Format("ID{0}", index + 1)].ToString()));
                }
            }
            strBldg.AppendFormat(" AND {0}.LCID = '{1}'", translationsSqlTable, culture.LCID);

            DataSet ds = new DataSet();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand(strBldg.ToString(), conn))
                {
                    comm.CommandType = System.Data.CommandType.Text;
                    // The adapter wraps this same command, so the command builder below generates
                    // its INSERT and UPDATE from this select and its parameters.
                    comm.Parameters.AddRange(keyParameters.ToArray());
                    SqlDataAdapter da = new SqlDataAdapter(comm);
                    da.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
                    da.Fill(ds, tableName);
                    bool newRow = false;
                    DataRow targetRow;
                    if (ds.Tables[tableName].Rows.Count > 0)
                    {
                        targetRow = ds.Tables[tableName].Rows[0];
                    }
                    else
                    {
                        // When no translation exists yet, a new row is built with the same key
                        // mapping as the lookup and with the culture's LCID.
                        targetRow = ds.Tables[tableName].NewRow();

                        for (int index = 0; index < KeyColumns.Count; index++)
                        {
                            if (index == 0)
                                targetRow[KeyColumns[index]] = row[idColumn].ToString();
                            else
                                targetRow[KeyColumns[index]] = row[string.Format("ID{0}", index + 1)].ToString();
                        }
                        targetRow["LCID"] = culture.LCID;
                        newRow = true;
                    }

                    // Only the translation column whose name equals the row's FIELD value is set.
                    // If FIELD matches no column, an existing row is saved unchanged and a new row
                    // is inserted with only keys and LCID.
                    foreach (string column in TranslationColumns)
                    {
                        if (column == row[fieldColumn].ToString())
                        {
                            targetRow[column] = row[valueColumn];
                        }
                    }

                    if (newRow)
                    {
                        ds.Tables[tableName].Rows.Add(targetRow);
                    }

                    // As in SaveTranslationData, the builder needs a primary key or unique column
                    // in the selected table to produce the UPDATE.
                    SqlCommandBuilder cb = new SqlCommandBuilder(da);
                    da.UpdateCommand = cb.GetUpdateCommand();
                    da.Update(ds, tableName);

                    // There is no transaction here, so the saved row stays in place even if the
                    // user stamp fails.
                    UpdateUsersLastServerUpdate(conn);
                }
            }
        }

        /// <summary>
        /// Runs the same all-translation-columns-empty delete as SaveTranslationData, across every
        /// LCID, on its own connection with no transaction. TranslationColumns must contain at
        /// least one column.
        /// </summary>
        public override void DeleteEmptyRows(string Table, List<string> TranslationColumns)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                string sqlTable = string.Format("{0}Translations", Table);
                string sqlString = string.Format("DELETE FROM {0} WHERE ", sqlTable);
                bool first = true;
                foreach (string column in TranslationColumns)
                {
                    if (!first)
                    {
                        sqlString += " AND ";
                    }
                    sqlString += string.Format(" ({0} IS NULL OR {0}='')", column);
                    first = false;
                }
                SqlCommand sqlCmd = new SqlCommand(sqlString, conn);
                sqlCmd.ExecuteNonQuery();
            }
        }
        #endregion

        #region PricingProfiles
        /// <summary>
        /// Returns profiles linked to the user directly (AssociationType 0) or through any client
        /// the user belongs to in UsersToClients (AssociationType 1), sorted by name. DISTINCT
        /// drops repeats when a profile matches through both routes or through several clients.
        /// </summary>
        public override PricingProfiles GetUserPricingProfiles(Guid userID, bool activeOnly)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                PricingProfiles rtnList = new PricingProfiles();
                StringBuilder strBldg = new StringBuilder();
                strBldg.Append("SELECT DISTINCT PP.ProfileID, PP.Name, PP.StartDate, PP.EndDate, PP.MarkupType FROM PricingProfiles PP \r\n\t                            INNER JOIN PricingProfileAssociations PPA on PP.ProfileID = PPA.ProfileID ");
                strBldg.Append("WHERE ");

                if (activeOnly)
                {
                    // A null StartDate or EndDate counts as an open bound. Today's date comes from
                    // the database function dbo.GetTodaySmallDate rather than the client clock.
                    strBldg.Append("(PP.StartDate IS NULL OR PP.StartDate <= dbo.GetTodaySmallDate()) ");
                    strBldg.Append("AND (PP.EndDate IS NULL OR PP.EndDate >= dbo.GetTodaySmallDate()) ");
                    // The trailing AND joins the date filter to the association condition that is
                    // always appended next.
                    strBldg.Append("AND ");
                }

                strBldg.Append("((PPA.AssociationType = 0 and PPA.AssociationID = @UserID)     \r\n\t                            OR (PPA.AssociationType = 1 and PPA.AssociationID IN (SELECT UsersToClients.ClientID FROM UsersToClients WHERE UsersToClients.UserID = @UserID)))\r\n                                ORDER BY PP.Name");


                using (SqlCommand comm = new SqlCommand(strBldg.ToString() , conn))
                {
                    comm.CommandType = System.Data.CommandType.Text;
                    comm.Parameters.AddWithValue("@UserID", userID);
                    using (SqlDataReader reader = comm.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Columns that are null leave the profile's defaults in place.
                            // PreferencesXMLComp is not selected, so preference groups are not
                            // loaded by this method.
                            PricingProfile profile = new PricingProfile();

                            if (reader["ProfileID"] != DBNull.Value)
                            {
                                profile.ProfileID = int.Parse(reader["ProfileID"].ToString());
                            }

                            if (reader["Name"] != DBNull.Value)
                            {
                                profile.Name = reader["Name"].ToString();
                            }

                            if (reader["StartDate"] != DBNull.Value)
                            {
                                profile.StartDate = (DateTime)reader["StartDate"];
                            }

                            if (reader["EndDate"] != DBNull.Value)
                            {
                                profile.EndDate = (DateTime)reader["EndDate"];
                            }

                            if (reader["MarkupType"] != DBNull.Value)
                            {
                                profile.MarkupType = (MarkupTypes)Convert.ToInt32(reader["MarkupType"]);
                            }

                            rtnList.Add(profile);
                        }
                    }
                }
                return rtnList;
            }
        }

        /// <summary>
        /// Sends two SELECTs in one batch: the profile row, then its associations. Returns null
        /// when no profile row exists, and association rows are read only when a profile was found.
        /// </summary>
        public override PricingProfile GetPricingProfile(int ProfileID)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                string paramters = @"SELECT PP.* FROM PricingProfiles PP WHERE PP.ProfileID=@ProfileID;
                                    SELECT PPA.* FROM PricingProfileAssociations PPA WHERE PPA.ProfileID=@ProfileID;";
                PricingProfile returnValue = null;
                
                using (SqlCommand comm = new SqlCommand(paramters, conn))
                {
                    comm.CommandType = System.Data.CommandType.Text;
                    comm.Parameters.AddWithValue("@ProfileID", ProfileID);
                    
                    using (SqlDataReader reader = comm.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // If more than one row came back, each row replaces the previous
                            // object, so the last row wins.
                            returnValue = new PricingProfile();
                            returnValue.ProfileID = ProfileID;

                            if (reader["PreferencesXMLComp"] != DBNull.Value)
                            {
                                // Preferences are stored compressed. They are unzipped, and the
                                // result is passed to LoadSerialization, the counterpart of the
                                // ZipData(GetSerialization()) step used when saving.
                                returnValue.ProfilePreferenceGroups.LoadSerialization(Zip.UnZipData((byte[])reader["PreferencesXMLComp"]));
                            }

                            if (reader["Name"] != DBNull.Value)
                            {
                                returnValue.Name = reader["Name"].ToString();
                            }

                            if (reader["StartDate"] != DBNull.Value)
                            {
                                returnValue.StartDate = (DateTime)reader["StartDate"];
                            }

                            if (reader["EndDate"] != DBNull.Value)
                            {
                                returnValue.EndDate = (DateTime)reader["EndDate"];
                            }

                            if (reader["MarkupType"] != DBNull.Value)
                            {
                                returnValue.MarkupType = (MarkupTypes)Convert.ToInt32(reader["MarkupType"]);
                            }
                        }
                        // NextResult moves the reader to the second SELECT of the batch, the
                        // association rows.
                        if (reader.NextResult() && returnValue != null)
                        {
                            while (reader.Read())
                            {
                                // Association rows with a null ID or type are skipped. The ID is
                                // parsed as a Guid from its string form.
                                if (reader["AssociationID"] != DBNull.Value && reader["AssociationType"] != DBNull.Value)
                                {
                                    PricingProfileAssociation association = new PricingProfileAssociation();
                                    association.AssociationID = new Guid(reader["AssociationID"].ToString());
                                    association.AssociationType = (PricingProfile.AssociationTypes)Convert.ToInt32(reader["AssociationType"]);
                                    returnValue.ProfileAssociations.Add(association);
                                }
                            }
                        }
                    }
                }
                return returnValue;
            }
        }

        /// <summary>
        /// Inserts the profile and reads its new identity through SCOPE_IDENTITY in the same batch,
        /// then inserts the associations and stamps users. If the scalar cannot be parsed, TryParse
        /// sets newID to 0 rather than leaving -1, and the association inserts are skipped.
        /// </summary>
        public override int AddPricingProfile(PricingProfile pricingProfile)
        {
            int newID = -1;
            using (SqlConnection conn = GetSqlConnection())
            {
                #region Add Profile
                string sqlParams = @"INSERT INTO PricingProfiles
                                (Name, StartDate, EndDate, MarkupType, PreferencesXMLComp)
                                VALUES
                                (@Name, @StartDate, @EndDate, @MarkupType, @PreferencesXMLComp); 
                                Select SCOPE_IDENTITY()";
                using (SqlCommand comm = new SqlCommand(sqlParams, conn))
                {
                    comm.CommandType = System.Data.CommandType.Text;
                    comm.Parameters.AddWithValue("@Name", pricingProfile.Name);
                    // DateTime.MinValue as a start date and DateTime.MaxValue as an end date are
                    // stored as NULL, meaning an open bound. Other dates keep only their date
                    // part.
                    if (pricingProfile.StartDate != DateTime.MinValue)
                    {
                        comm.Parameters.AddWithValue("@StartDate", pricingProfile.StartDate.Date);
                    }
                    else
                    {
                        comm.Parameters.AddWithValue("@StartDate", DBNull.Value);
                    }

                    if (pricingProfile.EndDate != DateTime.MaxValue)
                    {
                        comm.Parameters.AddWithValue("@EndDate", pricingProfile.EndDate.Date);
                    }
                    else
                    {
                        comm.Parameters.AddWithValue("@EndDate", DBNull.Value);
                    }
                     
                    // The enum is passed as its underlying integer value.
                    comm.Parameters.AddWithValue("@MarkupType", pricingProfile.MarkupType);
                    comm.Parameters.AddWithValue("@PreferencesXMLComp", Zip.ZipData(pricingProfile.ProfilePreferenceGroups.GetSerialization()));
                    int.TryParse(comm.ExecuteScalar().ToString(), out newID);
                }
                #endregion

                #region Add Profile Associations
                if (pricingProfile.ProfileAssociations != null && newID > 0)
                {
                    foreach (PricingProfileAssociation association in pricingProfile.ProfileAssociations)
                    {
                        string sqlAssociationInsert = @"INSERT INTO PricingProfileAssociations
                                        (ProfileID, AssociationID, AssociationType)
                                        VALUES
                                        (@ProfileID, @AssociationID, @AssociationType)";
                        using (SqlCommand comm = new SqlCommand(sqlAssociationInsert, conn))
                        {
                            comm.CommandType = System.Data.CommandType.Text;
                            comm.Parameters.AddWithValue("@ProfileID", newID);
                            comm.Parameters.AddWithValue("@AssociationID", association.AssociationID);
                            comm.Parameters.AddWithValue("@AssociationType", association.AssociationType);
                            comm.ExecuteNonQuery();
                        }
                    }
                }
                #endregion

                // Users are stamped after the associations are inserted, so the procedure can
                // reach the users through the new associations.
                UpdateUserLastServerUpdateForPricingPofile(conn, newID);
            }
            return newID;
        }

        /// <summary>
        /// Stamps users twice: once before the old associations are deleted and once after the new
        /// ones are inserted. That way users on both the removed and the added associations are
        /// stamped. Each statement commits on its own, and the method returns true or throws.
        /// </summary>
        public override bool UpdatePricingProfile(PricingProfile pricingProfile)
        {
            //We have to delete all of the associations and insert the new list
            using (SqlConnection conn = GetSqlConnection())
            {
                #region Update User Updated
                UpdateUserLastServerUpdateForPricingPofile(conn, pricingProfile.ProfileID);
                #endregion
                #region Update Profile
                string sqlParams = @"UPDATE PricingProfiles SET Name=@Name, StartDate=@StartDate, EndDate=@EndDate, MarkupType=@MarkupType, PreferencesXMLComp=@PreferencesXMLComp 
                                            WHERE ProfileID = @ProfileID";
                using (SqlCommand comm = new SqlCommand("DELETE FROM PricingProfileAssociations WHERE ProfileID=@ProfileID", conn))
                {
                    comm.CommandType = System.Data.CommandType.Text;
                    comm.Parameters.AddWithValue("@ProfileID", pricingProfile.ProfileID);
                    comm.ExecuteNonQuery();
                }

                // Uses the same MinValue/MaxValue-to-NULL date rule and the same compressed
                // preferences as AddPricingProfile, so the two stay consistent.
                using (SqlCommand comm = new SqlCommand(sqlParams, conn))
                {
                    comm.CommandType = System.Data.CommandType.Text;
                    comm.Parameters.AddWithValue("@ProfileID", pricingProfile.ProfileID);
                    comm.Parameters.AddWithValue("@Name", pricingProfile.Name);
                    if (pricingProfile.StartDate != DateTime.MinValue)
                    {
                        comm.Parameters.AddWithValue("@StartDate", pricingProfile.StartDate.Date);
                    }
                    else
                    {
                        comm.Parameters.AddWithValue("@StartDate", DBNull.Value);
                    }

                    if (pricingProfile.EndDate != DateTime.MaxValue)
                    {
                        comm.Parameters.AddWithValue("@EndDate", pricingProfile.EndDate.Date);
                    }
                    else
                    {
                        comm.Parameters.AddWithValue("@EndDate", DBNull.Value);
                    }

                    comm.Parameters.AddWithValue("@MarkupType", pricingProfile.MarkupType);
                    comm.Parameters.AddWithValue("@PreferencesXMLComp", Zip.ZipData(pricingProfile.ProfilePreferenceGroups.GetSerialization()));
                    comm.ExecuteNonQuery();
                }
                #endregion

                #region Add Profile Associations
                if (pricingProfile.ProfileAssociations != null)
                {
                    foreach (PricingProfileAssociation association in pricingProfile.ProfileAssociations)
                    {
                        string sqlAssociationInsert = @"INSERT INTO PricingProfileAssociations
                                        (ProfileID, AssociationID, AssociationType)
                                        VALUES
                                        (@ProfileID, @AssociationID, @AssociationType)";
                        using (SqlCommand comm = new SqlCommand(sqlAssociationInsert, conn))
                        {
                            comm.CommandType = System.Data.CommandType.Text;
                            comm.Parameters.AddWithValue("@ProfileID", pricingProfile.ProfileID);
                            comm.Parameters.AddWithValue("@AssociationID", association.AssociationID);
                            comm.Parameters.AddWithValue("@AssociationType", association.AssociationType);
                            comm.ExecuteNonQuery();
                        }
                    }
                }
                #endregion

                #region Update User Updated
                UpdateUserLastServerUpdateForPricingPofile(conn, pricingProfile.ProfileID);
                #endregion
            }
            return true;
        }

        /// <summary>
        /// Stamps users, then deletes the profile and its associations in one batch. The stamp
        /// runs first so the procedure can still reach users through the associations.
        /// </summary>
        public override bool DeletePricingProfile(int ProfileID)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                UpdateUserLastServerUpdateForPricingPofile(conn, ProfileID);
                using (SqlCommand comm = new SqlCommand(@"DELETE FROM PricingProfiles WHERE ProfileID = @ProfileID;
                                DELETE FROM PricingProfileAssociations WHERE ProfileID = @ProfileID;", conn))
                {
                    comm.CommandType = System.Data.CommandType.Text;
                    comm.Parameters.AddWithValue("@ProfileID", ProfileID);
                    comm.ExecuteNonQuery();
                }
            }
            return true;
        }

        /// <summary>
        /// Runs the stored procedure that updates the last updated date of the users for the given pricing profile.
        /// </summary>
        /// <param name="conn"></param>
        /// <param name="profileID"></param>
        private void UpdateUserLastServerUpdateForPricingPofile(SqlConnection conn, int profileID)
        {
            using (SqlCommand comm = new SqlCommand("UpdateUserLastUpdatedDateForPricingProfile", conn))
            {
                comm.CommandType = System.Data.CommandType.StoredProcedure;
                comm.Parameters.AddWithValue("@ProfileID", profileID);
                comm.ExecuteNonQuery();
            }
        }
        #endregion


        #region ProductTreeOverlayImageRule

        /// <summary>
        /// Loads the image rules for one brand through a stored procedure. TreeNodeType is read as
        /// text and parsed with Enum.Parse, which accepts a member name or a numeric string and
        /// throws for any other value.
        /// </summary>
        public override List<ImageOverlayTreeNode> LoadProductTreeOverlayImageRules(int brandID)
        {
            List<ImageOverlayTreeNode> nodeList = new List<ImageOverlayTreeNode>();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand("LoadProductTreeOverlayImageRules", conn))
                {
                    comm.CommandType = System.Data.CommandType.StoredProcedure;

                    comm.Parameters.AddWithValue("@BrandID", brandID);

                    using (SqlDataReader reader = comm.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ImageOverlayTreeNode node = new ImageOverlayTreeNode();

                            if (reader["TreeNodeID"] != DBNull.Value)
                            {
                                node.ID = Convert.ToInt32(reader["TreeNodeID"]);
                            }

                            if (reader["TreeNodeType"] != DBNull.Value)
                            {
                                node.SetTreeType((InTreeTypes)Enum.Parse(typeof(InTreeTypes), reader["TreeNodeType"].ToString()));
                            }

                            if (reader["ImageLocation"] != DBNull.Value)
                            {
                                node.ImageLocation = reader["ImageLocation"].ToString();
                            }

                            // Dates pass through ToString and TryParse with the current culture.
                            // Null or unparseable values leave the node's dates at their defaults.
                            DateTime newDate;
                            object dateObject = reader["StartDate"];
                            if (dateObject != DBNull.Value && DateTime.TryParse(dateObject.ToString(), out newDate))
                            {
                                node.StartDate = newDate;
                            }

                            dateObject = reader["EndDate"];
                            if (dateObject != DBNull.Value && DateTime.TryParse(dateObject.ToString(), out newDate))
                            {
                                node.EndDate = newDate;
                            }

                            nodeList.Add(node);
                        }
                    }
                }
            }
            return nodeList;
        }

       
        /// <summary>
        /// Deletes overlay images that no rule refers to. Under SQL NOT IN rules, a single rule
        /// with a NULL ImageID makes the condition unknown for every row, and nothing is deleted.
        /// </summary>
        public override void CleanupUnusedImagePaths()
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand("DELETE FROM [ProductTreeOverlayImages] WHERE ID NOT IN (SELECT ImageID FROM [ProductTreeOverlayImageRules])", conn))
                {
                    comm.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Runs the save procedure once per node with one reused command, then stamps users a
        /// single time after all nodes are saved. An empty list still triggers the stamp.
        /// </summary>
        public override void SaveProductTreeImageOverlayRules(List<ImageOverlayTreeNode> list, int brandID)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand("SaveProductOverlayImageRule", conn))
                {
                    comm.CommandType = System.Data.CommandType.StoredProcedure;

                    foreach (ImageOverlayTreeNode node in list)
                    {
                        comm.Parameters.AddWithValue("@TreeNodeID", node.ID);
                        comm.Parameters.AddWithValue("@TreeNodeType", (int)node.Type);
                        comm.Parameters.AddWithValue("@BrandID", brandID);
                        comm.Parameters.AddWithValue("@ImageLocation", node.ImageLocation);


                        comm.Parameters.AddWithValue("@StartDate", SetProductTreeImageOverlayRulesDates(node.StartDate));

                        comm.Parameters.AddWithValue("@EndDate", SetProductTreeImageOverlayRulesDates(node.EndDate));

                        comm.ExecuteNonQuery();

                        // The parameters must be cleared, or the next node's AddWithValue calls
                        // would add duplicate parameter names to the reused command.
                        comm.Parameters.Clear();
                    }

                }

                UpdateUsersLastServerUpdate(conn, true, null);
            }
        }

        /// <summary>
        /// Maps DateTime.MinValue to DBNull so an unset date is stored as NULL. Unlike pricing
        /// profile end dates, DateTime.MaxValue is passed through unchanged.
        /// </summary>
        private object SetProductTreeImageOverlayRulesDates(DateTime dateToAdd)
        {
            if (dateToAdd.Equals(DateTime.MinValue))
            {
                return DBNull.Value;
            }
            else
            {
                return dateToAdd;
            }
        }

        /// <summary>
        /// Gets ProductTreeOverlayImageRuleEntitys from the database via SQL query
        /// </summary>
        /// <returns></returns>
        public override ProductTreeOverlayImageRuleEntityList GetProductTreeOverlayImageRules()
        {
            ProductTreeOverlayImageRuleEntityList list = new ProductTreeOverlayImageRuleEntityList();

            string sql = @"SELECT TreeNodeID, TreeNodeType, BrandID, ImageID, StartDate, EndDate 
                                    from ProductTreeOverlayImageRules";

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand(sql, conn))
                {
                    using (SqlDataReader reader = comm.ExecuteReader())
                    {
                        // A rule is kept only when its node ID, node type, brand ID and image ID
                        // all parse. A null ImageID becomes an empty string, fails TryParse, and
                        // the row is skipped. TreeNodeType must fit a byte, 0 to 255.
                        while (reader.Read())
                        {
                            int nodeId;
                            int brandId;
                            int imageId;
                            byte nodeType;

                            //Check for validity
                            if (reader["TreeNodeID"] != DBNull.Value &&
                                reader["TreeNodeType"] != DBNull.Value &&
                                reader["BrandID"] != DBNull.Value &&
                                int.TryParse(reader["TreeNodeID"].ToString(), out nodeId) &&
                                byte.TryParse(reader["TreeNodeType"].ToString(), out nodeType) &&
                                int.TryParse(reader["BrandID"].ToString(), out brandId) &&
                                int.TryParse(reader["ImageID"].ToString(), out imageId))
                            {
                                DateTime startDate;
                                DateTime endDate;

                                // A null or unparseable date becomes an empty or invalid string.
                                // TryParse then leaves DateTime.MinValue, the same value
                                // SetProductTreeImageOverlayRulesDates turns into NULL.
                                DateTime.TryParse(reader["StartDate"].ToString(), out startDate);
                                DateTime.TryParse(reader["EndDate"].ToString(), out endDate);

                                list.Add(new ProductTreeOverlayImageRuleEntity
                                {
                                    BrandId = brandId,
                                    TreeNodeId = nodeId,
                                    ImageId = imageId,
                                    TreeNodeType = nodeType,
                                    StartDate = startDate,
                                    EndDate = endDate
                                });
                            }
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Gets ProductTreeOverlayImageToFilePathEntitys from the database via SQL query
        /// </summary>
        /// <returns></returns>
        public override ProductTreeOverlayImageToFilePathEntityList GetProductTreeOverlayImageFilePaths()
        {
            ProductTreeOverlayImageToFilePathEntityList list = new ProductTreeOverlayImageToFilePathEntityList();

            string sql = @"SELECT ID, ImageLocation from ProductTreeOverlayImages";

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand(sql, conn))
                {
                    using (SqlDataReader reader = comm.ExecuteReader())
                    {
                        // Rows with a null or unparseable ID, or a null or empty location, are
                        // skipped, so every entry returned has a usable path.
                        while (reader.Read())
                        {
                            int id;
                            string imageLocation;

                            //Check for validity
                            if (reader["ID"] != DBNull.Value &&
                                reader["ImageLocation"] != DBNull.Value &&
                                int.TryParse(reader["ID"].ToString(), out id))
                            {
                                imageLocation = reader["ImageLocation"].ToString();
                                if (!string.IsNullOrEmpty(imageLocation))
                                {
                                    list.Add(new ProductTreeOverlayImageToFilePathEntity { ID = id, ImageLocation = imageLocation });
                                }
                            }
                        }
                    }
                }

            }

            return list;
        }



        #endregion

        #endregion
    }
}
