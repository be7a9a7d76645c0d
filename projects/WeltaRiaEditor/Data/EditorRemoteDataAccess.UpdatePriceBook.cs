/*
 * Reads and writes editor data in two SQL Server databases: the one reached through
 * m_sPPlusConnectionString and the one reached through m_sBrabeRenConnectionString. The first
 * holds price books, pricing lookups, price mods, pricing variables, profile series and
 * categories, QA/GC question tables and limitations. The second holds preference and global-change
 * XML, keyed by CONFIGURATOR_ID and culture. Each public method creates a connection for that call
 * and releases it before returning, either directly or through an overload, so the only state the
 * methods share is the connection strings and CONFIGURATOR_ID. Much of the SQL is delegated to
 * static PKToolsDataAccess helpers that receive the open connection. Many readers check the
 * connection string first and return null, false, -1 or empty strings instead of querying.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;
using ZALDETIA.EnumConverters;
using WeltaRia;
using WeltaRia.PocketPC;
using WeltaRiaEditor.Business;
using PKTools;
using PKToolsBusinessLogic;
using PKToolsDataAccess;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region Public Methods

        /// <summary>
        /// Renames the price book whose ID matches. The Name parameter is sized to 50, so SqlClient
        /// sends at most 50 characters of a longer name.
        /// </summary>
        public void UpdatePriceBook(int id, string name)
        {
            using (var vSQLConn = new SqlConnection(m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                const string UpdateSQLStmt = "UPDATE PricebooksIdentityID SET Name = @Name WHERE ID = @ID";
                using (var vSQLCmd = new SqlCommand(UpdateSQLStmt, vSQLConn))
                {
                    var namePram = new SqlParameter("@Name", SqlDbType.NVarChar, 50) {Value = name};
                    vSQLCmd.Parameters.Add(namePram);

                    var idPram = new SqlParameter("@ID", SqlDbType.Int) {Value = id};
                    vSQLCmd.Parameters.Add(idPram);

                    // The affected-row count is discarded, so an ID that matches no row completes
                    // without any signal.
                    vSQLCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns the maximum ID that is being used in the indicated table
        /// </summary>
        /// <param name="TableName"></param>
        /// <returns></returns>
        public int GetMaxID(string TableName)
        {
            // Stays -1 when ValidPPConnectionString fails; in that case no connection is opened.
            int iRetVal = -1;
            if (this.ValidPPConnectionString())
            {
                using (SqlConnection vSQLConn = new SqlConnection(this.m_sPPlusConnectionString))
                {
                    vSQLConn.Open();
                    // The MAX lookup itself runs in the PKToolsDataAccess helper on this open
                    // connection; the using block disposes the connection once the value is back.
                    iRetVal = PKToolsDataAccess.PKToolsDataAccess.GetMaxID(vSQLConn, TableName);
                }
            }
            return iRetVal;
        }

        /// <summary>
        /// Deletes all records in the dimpricing table for the give PRICECODE and PriceBook where
        /// GroupID = 0
        /// </summary>
        /// <param name="lookupTableName"></param>
        /// <param name="priceBookID"></param>
        public void DeletePricingLookupDimRecords(string lookupTableName, int priceBookID)
        {
            // Only rows for this lookup table name and price book with GroupID 0 are removed; rows
            // with any other GroupID are left in place.
            using (var vSQLConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                using (var vSQLCmd = vSQLConn.CreateCommand())
                {
                    vSQLCmd.CommandText =
                        "DELETE FROM dimpricing WHERE PRICECODE = @PRICECODE AND PriceBook = @PriceBookID and GroupID = @GroupID";
                    vSQLCmd.Parameters.AddWithValue("@PRICECODE", lookupTableName);
                    vSQLCmd.Parameters.AddWithValue("@PriceBookID", priceBookID);
                    vSQLCmd.Parameters.AddWithValue("@GroupID", 0);
                    vSQLCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Adds a SimpleRuleQuestion to the database for a lookupColumn
        /// </summary>
        /// <param name="srq"></param>
        public void AddSimpleRuleQuestionForLookupColumn(SimpleRuleQuestion srq)
        {
            // The connection string is verified before opening. The insert SQL lives in the
            // PKToolsDataAccess helper, which gets the open connection and the whole question
            // object.
            VerifyValidConnectionString();
            using (var vSQLConn = new SqlConnection(m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                PKToolsDataAccess.PKToolsDataAccess.AddSimpleRuleQuestionForLookupColumn(vSQLConn, srq);
            }
        }

        /// <summary>
        ///Deletes the assoticated SimpleRule from the dbo
        /// </summary>
        /// <param name="ID"></param>
        public void DeleteSimpleRuleQuestion(int ID)
        {
            using (var vSQLConn = new SqlConnection(m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                // Hands the open connection to the overload that does the delete; this method only
                // owns the connection's lifetime.
                DeleteSimpleRuleQuestion(vSQLConn, ID);
                
            }
        }

        /// <summary>
        /// Adds the PriceMod to the appropriate PricingBook in the center point database
        /// </summary>
        /// <param name="oMod"></param>
        public void AddPriceMod(PriceMod oMod, int PriceBookID)
        {
            // The price mod and pricing variable methods below share one shape: verify the
            // connection string, open a connection, and pass it to the matching PKToolsDataAccess
            // helper together with the object or ID and, for adds and updates, the price book ID.
            VerifyValidConnectionString();
            using (var vSQLConn = new SqlConnection(m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                PKToolsDataAccess.PKToolsDataAccess.AddPriceMod(vSQLConn, oMod, PriceBookID);
            }
        }

        /// <summary>
        /// Delete the PriceMod from the Center Point database table PriceMods
        /// </summary>
        /// <param name="ID"></param>
        public bool DeletePriceMod(int ID)
        {
            VerifyValidConnectionString();
            using (var vSQLConn = new SqlConnection(m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                // The helper's bool is returned from inside the using block, so the connection is
                // disposed after the result has been computed.
                return PKToolsDataAccess.PKToolsDataAccess.DeletePriceMod(vSQLConn, ID);
            }
        }

        /// <summary>
        /// Updates the passed in Mod
        /// </summary>
        /// <param name="oMod"></param>
        public bool UpdatePriceMod(PriceMod oMod, int PriceBookID)
        {
            VerifyValidConnectionString();
            using (var vSQLConn = new SqlConnection(m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                // Same pattern as DeletePriceMod: the helper's result is passed straight back to
                // the caller.
                return PKToolsDataAccess.PKToolsDataAccess.UpdatePriceMod(vSQLConn, oMod, PriceBookID);
            }
        }

        /// <summary>
        /// Adds the CustomCalculation to the appropriate PricingBook in the center point database
        /// </summary>
        /// <param name="oVariable"></param>
        public void AddPricingVariable(CustomCalculation oVariable, int PriceBookID)
        {
            // Pricing variables are CustomCalculation objects stored against a price book ID, and
            // they follow the same add, update and delete flow as price mods.
            VerifyValidConnectionString();
            using (var vSQLConn = new SqlConnection(m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                PKToolsDataAccess.PKToolsDataAccess.AddPricingVariable(vSQLConn, oVariable, PriceBookID);
            }
        }

        /// <summary>
        /// Delete the PricingVariable from the Center Point database table CustomCalculations
        /// </summary>
        /// <param name="ID"></param>
        public void DeletePricingVariable(int ID)
        {
            VerifyValidConnectionString();
            using (var vSQLConn = new SqlConnection(m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                PKToolsDataAccess.PKToolsDataAccess.DeletePricingVariable(vSQLConn, ID);
            }
        }

        /// <summary>
        /// Updates the PricingVariable
        /// </summary>
        /// <param name="oVariable"></param>
        public void UpdatePricingVariable(CustomCalculation oVariable, int PriceBookID)
        {
            VerifyValidConnectionString();
            using (var vSQLConn = new SqlConnection(m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                PKToolsDataAccess.PKToolsDataAccess.UpdatePricingVariable(vSQLConn, oVariable, PriceBookID);
            }
        }

        /// <summary>
        /// Execute a SQL query on the Center Point database.
        /// </summary>
        /// <param name="Query"></param>
        /// <returns></returns>
        public DataSet ExecuteSQLQuery(string Query)
        {
            // Returns null, not an empty DataSet, when the connection string check fails.
            if (!ValidPPConnectionString())
            {
                return null;
            }
            SqlConnection SQLConn = new SqlConnection(m_sPPlusConnectionString);
            // The query text runs exactly as given. SqlDataAdapter.Fill opens a closed connection
            // itself and closes it again, which is why there is no Open call. Each result set
            // becomes one table in DS.
            SqlDataAdapter SQLDA = new SqlDataAdapter(Query, SQLConn);
            DataSet DS = new DataSet();
            SQLDA.Fill(DS);
            SQLConn.Close();
            return DS;
        }

        /// <summary>
        /// Execute a SQL non-query on the Center Point database.
        /// </summary>
        /// <param name="sSQL"></param>
        /// <returns></returns>
        private bool ExecuteSQLNonQuery(string sSQL)
        {
            // Returns true only when at least one row is affected. An UPDATE that matches nothing
            // returns 0, and statements other than INSERT, UPDATE or DELETE make ExecuteNonQuery
            // return -1, so both cases give false.
            if (!ValidPPConnectionString())
            {
                return false;
            }
            using (SqlConnection SQLConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                SQLConn.Open();
                using (SqlCommand SQLCmd = new SqlCommand(sSQL, SQLConn))
                {
                    bool bSuccess = (SQLCmd.ExecuteNonQuery() > 0);
                    SQLConn.Close();
                    return bSuccess;
                }
            }
        }

        /// <summary>
        /// Retrieves the ProfileSeries from the database
        /// </summary>
        /// <returns></returns>
        public ProfileSeriesList GetAllProfileSeries()
        {
            // A null result means the connection string check failed; an empty list means the
            // table has no rows.
            if (!ValidPPConnectionString())
            {
                return null;
            }
            ProfileSeriesList profileSeriesList = new ProfileSeriesList();
            // Rows come back sorted by DisplayName, so the list keeps that order.
            string query = "SELECT ID, DisplayName, BackendName FROM ProfileSeries ORDER BY DisplayName";
            using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
            using (SqlCommand cmd = new SqlCommand(query, conn))
            {
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        ProfileSeries profileSeries = new ProfileSeries();
                        // These are direct casts, so a NULL BackendName or DisplayName in the
                        // database throws InvalidCastException, because DBNull is not a string.
                        profileSeries.ID = (int)reader["ID"];
                        profileSeries.BackendName = (string)reader["BackendName"];
                        profileSeries.DisplayName = (string)reader["DisplayName"];
                        profileSeriesList.Add(profileSeries);
                    }
                }
            }
            return profileSeriesList;
        }

        /// <summary>
        /// Retrieves the ProfileCategory from the database
        /// </summary>
        /// <returns></returns>
        public ProfileCategoryList GetAllProfileCategories()
        {
            // Same read pattern as GetAllProfileSeries, applied to the ProfileCategories table.
            if (!ValidPPConnectionString())
            {
                return null;
            }
            ProfileCategoryList profileCategoryList = new ProfileCategoryList();
            string query = "SELECT ID, DisplayName, BackendName FROM ProfileCategories ORDER BY DisplayName";
            using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
            using (SqlCommand cmd = new SqlCommand(query, conn))
            {
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        ProfileCategory ProfileCategory = new ProfileCategory();
                        ProfileCategory.ID = (int)reader["ID"];
                        ProfileCategory.BackendName = (string)reader["BackendName"];
                        ProfileCategory.DisplayName = (string)reader["DisplayName"];
                        profileCategoryList.Add(ProfileCategory);
                    }
                }
            }
            return profileCategoryList;
        }

        /// <summary>
        /// Saves the ProfileSeries in the database
        /// </summary>
        public bool SaveProfileSeries(ProfileSeries profileSeries, String orginalBackendName, bool deleteLink)
        {
            // The series row is located by its original backend name, not by ID. That lets the
            // BackendName itself change, and the second step then carries the change over to
            // Templates. The two updates do not share a transaction, so if the Templates update
            // throws, the series row keeps its new values.
            using (var vSQLConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                using (SqlCommand updateProfileSeriesCmd = new SqlCommand("UPDATE ProfileSeries SET DisplayName=@DisplayName, BackendName=@BackendName WHERE BackendName=@OrginalBackendName", vSQLConn))
                {
                    updateProfileSeriesCmd.CommandType = CommandType.Text;
                    updateProfileSeriesCmd.Parameters.AddWithValue("@DisplayName", profileSeries.DisplayName);
                    updateProfileSeriesCmd.Parameters.AddWithValue("@BackendName", profileSeries.BackendName);
                    updateProfileSeriesCmd.Parameters.AddWithValue("@OrginalBackendName", orginalBackendName);
                    updateProfileSeriesCmd.ExecuteNonQuery();
                }

                // Example: original "A", new "B". With deleteLink false, templates that pointed at
                // "A" now point at "B"; with deleteLink true they get NULL. When the name is
                // unchanged, Templates is untouched whatever deleteLink is.
                if (orginalBackendName != profileSeries.BackendName)
                {
                    string sqlString = "";
                    if (!deleteLink)
                    {
                        sqlString = "UPDATE Templates SET ProfileSeriesBackendName=@ProfileSeriesBackendName WHERE ProfileSeriesBackendName=@OrginalBackendName";
                    }else{
                        sqlString = "UPDATE Templates SET ProfileSeriesBackendName=NULL WHERE ProfileSeriesBackendName=@OrginalBackendName";
                    }
                    using (SqlCommand sqlCommand = new SqlCommand(sqlString, vSQLConn))
                    {
                        sqlCommand.CommandType = CommandType.Text;
                        // The rename parameter is added only for the non-delete statement, because
                        // the NULL statement has no placeholder for it.
                        if (!deleteLink)
                        {
                            sqlCommand.Parameters.AddWithValue("@ProfileSeriesBackendName", profileSeries.BackendName);
                        }
                        sqlCommand.Parameters.AddWithValue("@OrginalBackendName", orginalBackendName);
                        sqlCommand.ExecuteNonQuery();
                    }
                }
                
            }
            // Always returns true; any database failure surfaces as an exception thrown by
            // SqlClient before this point.
            return true;
        }

        /// <summary>
        /// Deletes the ProfileSeries in the database
        /// </summary>
        public bool DeleteProfileSeries(ProfileSeries profileSeries)
        {
            // Template links to this backend name are set to NULL before the series row is
            // deleted, so after both commands succeed no template keeps the removed name.
            using (var vSQLConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                using (SqlCommand dropTemplateLinkCmd = new SqlCommand("UPDATE Templates SET ProfileSeriesBackendName=NULL WHERE ProfileSeriesBackendName=@ProfileSeriesBackendName", vSQLConn))
                {
                    dropTemplateLinkCmd.CommandType = CommandType.Text;
                    dropTemplateLinkCmd.Parameters.AddWithValue("@ProfileSeriesBackendName", profileSeries.BackendName);
                    dropTemplateLinkCmd.ExecuteNonQuery();
                }

                using (SqlCommand deleteProfileSeriesCmd = new SqlCommand("DELETE FROM ProfileSeries WHERE BackendName=@BackendName", vSQLConn))
                {
                    deleteProfileSeriesCmd.CommandType = CommandType.Text;
                    deleteProfileSeriesCmd.Parameters.AddWithValue("@BackendName", profileSeries.BackendName);
                    deleteProfileSeriesCmd.ExecuteNonQuery();
                }
            }
            return true;
        }

        /// <summary>
        /// Adds a new ProfileSeries
        /// </summary>
        public bool AddProfileSeries(ProfileSeries profileSeries)
        {
            // No ID column is inserted, and the passed object's ID is not refreshed from the new
            // row.
            string sqlString = "INSERT INTO ProfileSeries(DisplayName, BackendName) VALUES(@DisplayName, @BackendName)";
            using (var vSQLConn = new SqlConnection(this.m_sPPlusConnectionString))
            using (SqlCommand altervProfileSeriesCmd = new SqlCommand(sqlString, vSQLConn))
            {
                vSQLConn.Open();
                altervProfileSeriesCmd.CommandType = CommandType.Text;
                altervProfileSeriesCmd.Parameters.AddWithValue("@BackendName", profileSeries.BackendName);
                altervProfileSeriesCmd.Parameters.AddWithValue("@DisplayName", profileSeries.DisplayName);
                altervProfileSeriesCmd.ExecuteNonQuery();
            }
            return true;
        }

        /// <summary>
        ///Adds a new ProfileCategory
        /// </summary>
        public bool AddProfileCategory(ProfileCategory profileCategory)
        {
            // Same insert shape as AddProfileSeries, applied to ProfileCategories.
            string sqlString = "INSERT INTO ProfileCategories(DisplayName, BackendName) VALUES(@DisplayName, @BackendName)";
            using (var vSQLConn = new SqlConnection(this.m_sPPlusConnectionString))
            using (SqlCommand altervProfileCategoryCmd = new SqlCommand(sqlString, vSQLConn))
            {
                vSQLConn.Open();
                altervProfileCategoryCmd.CommandType = CommandType.Text;
                altervProfileCategoryCmd.Parameters.AddWithValue("@BackendName", profileCategory.BackendName);
                altervProfileCategoryCmd.Parameters.AddWithValue("@DisplayName", profileCategory.DisplayName);
                altervProfileCategoryCmd.ExecuteNonQuery();
            }
            return true;
        }

        /// <summary>
        /// Saves the ProfileCategory in the database
        /// </summary>
        public bool SaveProfileCategory(ProfileCategory profileCategory, String orginalBackendName, bool deleteLink)
        {
            // Works like SaveProfileSeries, except that category links live in
            // PriceModsIdentityID.ProfileCategoryBackendName rather than in Templates.
            using (var vSQLConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                using (SqlCommand updateProfileCategoryCmd = new SqlCommand("UPDATE ProfileCategories SET DisplayName=@DisplayName, BackendName=@BackendName WHERE BackendName=@OrginalBackendName", vSQLConn))
                {
                    updateProfileCategoryCmd.CommandType = CommandType.Text;
                    updateProfileCategoryCmd.Parameters.AddWithValue("@BackendName", profileCategory.BackendName);
                    updateProfileCategoryCmd.Parameters.AddWithValue("@DisplayName", profileCategory.DisplayName);
                    updateProfileCategoryCmd.Parameters.AddWithValue("@OrginalBackendName", orginalBackendName);
                    updateProfileCategoryCmd.ExecuteNonQuery();
                }

                if (orginalBackendName != profileCategory.BackendName)
                {
                    string sqlString = "";
                    // The branches are written in the reverse order from SaveProfileSeries but
                    // pick the same statements. The placeholder named @ProfileSeriesBackendName
                    // carries the category's new BackendName.
                    if (deleteLink)
                    {
                        sqlString = "UPDATE PriceModsIdentityID SET ProfileCategoryBackendName=NULL WHERE ProfileCategoryBackendName=@OrginalBackendName";
                    }
                    else
                    {
                        sqlString = "UPDATE PriceModsIdentityID SET ProfileCategoryBackendName=@ProfileSeriesBackendName WHERE ProfileCategoryBackendName=@OrginalBackendName";
                    }
                    using (SqlCommand sqlCommand = new SqlCommand(sqlString, vSQLConn))
                    {
                        sqlCommand.CommandType = CommandType.Text;
                        if (!deleteLink)
                        {
                            sqlCommand.Parameters.AddWithValue("@ProfileSeriesBackendName", profileCategory.BackendName);
                        }
                        sqlCommand.Parameters.AddWithValue("@OrginalBackendName", orginalBackendName);
                        sqlCommand.ExecuteNonQuery();
                    }
                }

            }
            return true;
        }

        /// <summary>
        /// Deletes the ProfileCategory in the database
        /// </summary>
        public bool DeleteProfileCategory(ProfileCategory profileCategory)
        {
            // Price mod links to the category are set to NULL first, and only then is the category
            // row deleted by BackendName.
            using (var vSQLConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                vSQLConn.Open();
                using (SqlCommand dropProfileCagtegoryLinkCmd = new SqlCommand("UPDATE PriceModsIdentityID SET ProfileCategoryBackendName=NULL WHERE ProfileCategoryBackendName=@ProfileCategoryBackendName", vSQLConn))
                {
                    dropProfileCagtegoryLinkCmd.CommandType = CommandType.Text;
                    dropProfileCagtegoryLinkCmd.Parameters.AddWithValue("@ProfileCategoryBackendName", profileCategory.BackendName);
                    dropProfileCagtegoryLinkCmd.ExecuteNonQuery();
                }

                using (SqlCommand deleteProfileCategoryCmd = new SqlCommand("DELETE FROM ProfileCategories WHERE BackendName=@BackendName", vSQLConn))
                {
                    deleteProfileCategoryCmd.CommandType = CommandType.Text;
                    deleteProfileCategoryCmd.Parameters.AddWithValue("@BackendName", profileCategory.BackendName);
                    deleteProfileCategoryCmd.ExecuteNonQuery();
                }
            }
            return true;
        }

        /// <summary>
        /// Returns a data table containing all the user-defined window QA/GC preferences
        /// </summary>
        /// <returns></returns>
        public DataTable GetWindowQAGCPref(bool Preferences, int iGreaterThanValue, int iLessThanValue)
        {
            // Stays null when the connection string check fails. The Preferences flag and the two
            // range values go to the helper as given, with the last argument passed as null.
            DataTable dtRetVal = null;
            if (this.ValidPPConnectionString())
            {
                using (SqlConnection SQLConn = new SqlConnection(m_sPPlusConnectionString))
                {
                    SQLConn.Open();
                    dtRetVal = PKToolsDataAccess.PKToolsDataAccess.GetWindowQAGCPref(SQLConn, Preferences,
                                                                               iGreaterThanValue, iLessThanValue,
                                                                               null);
                }
            }
            return dtRetVal;
        }

        /// <summary>
        /// Returns a data table containing all the user-defined wrapping QA/GC preferences
        /// </summary>
        /// <returns></returns>
        public DataTable GetWrappingQAGCPref(bool Preferences)
        {
            // Same guard-and-delegate pattern as the window version, without range values.
            DataTable dtRetVal = null;
            if (this.ValidPPConnectionString())
            {
                using (SqlConnection SQLConn = new SqlConnection(m_sPPlusConnectionString))
                {
                    SQLConn.Open();
                    dtRetVal = PKToolsDataAccess.PKToolsDataAccess.GetWrappingQAGCPref(SQLConn, Preferences);
                }
            }
            return dtRetVal;
        }

        /// <summary>
        /// Returns a data table containing all the user-defined QA/GC grille application preferences
        /// </summary>
        /// <returns></returns>
        public DataTable GetGrilleAppQAGCPref(bool Preferences)
        {
            // As above; the grille readers that follow pass null as the final helper argument as
            // well.
            DataTable dtRetVal = null;
            if (this.ValidPPConnectionString())
            {
                using (SqlConnection SQLConn = new SqlConnection(m_sPPlusConnectionString))
                {
                    SQLConn.Open();
                    dtRetVal = PKToolsDataAccess.PKToolsDataAccess.GetGrilleAppQAGCPref(SQLConn, Preferences, null);
                }
            }
            return dtRetVal;
        }

        /// <summary>
        /// Returns a data table containing all the user-defined grille application GC preferences
        /// </summary>
        /// <returns></returns>
        public DataTable GetGrilleAppGCPref(bool Preferences)
        {
            DataTable dtRetVal = null;
            if (this.ValidPPConnectionString())
            {
                using (SqlConnection SQLConn = new SqlConnection(m_sPPlusConnectionString))
                {
                    SQLConn.Open();
                    dtRetVal = PKToolsDataAccess.PKToolsDataAccess.GetGrilleAppGCPref(SQLConn, Preferences, null);
                }
            }
            return dtRetVal;
        }

        /// <summary>
        /// Returns a data table containing all the user-defined grille pattern GC preferences
        /// </summary>
        /// <returns></returns>
        public DataTable GetGrillePatternGCPref(bool Preferences)
        {
            DataTable dtRetVal = null;
            if (this.ValidPPConnectionString())
            {
                using (SqlConnection SQLConn = new SqlConnection(m_sPPlusConnectionString))
                {
                    SQLConn.Open();
                    dtRetVal = PKToolsDataAccess.PKToolsDataAccess.GetGrillePatternGCPref(SQLConn, Preferences, null);
                }
            }
            return dtRetVal;
        }

        /// <summary>
        /// Returns a data table containing all the user-defined layout QA/GC preferences
        /// </summary>
        /// <returns></returns>
        public DataTable GetLayoutQAGCPref(bool Preferences)
        {
            // The SQL for this method is built here rather than in PKToolsDataAccess.
            if (!ValidPPConnectionString())
            {
                return null;
            }
            // The try/finally closes the connection on every exit: the early table return, the
            // fallthrough null, and any exception from Open or Fill.
            SqlConnection sqlConn = null;
            try
            {
                sqlConn = new SqlConnection(this.m_sPPlusConnectionString);
                sqlConn.Open();

                StringBuilder sLayoutQuestions = new StringBuilder();
                // DISTINCT removes repeated question/answer rows, for example when the same link
                // exists twice in LayoutQuestionsToAnswers.
                sLayoutQuestions.Append("SELECT DISTINCT Q.DisplayName AS Q_DisplayName, Q.QuestionType AS Q_Type,");
                sLayoutQuestions.Append(" Q.QuestionOrder AS Q_Order, A.DisplayName AS A_DisplayName,");
                sLayoutQuestions.Append(" A.FloatValue AS A_Value, A.AnswerOrder AS A_Order");
                sLayoutQuestions.Append(" FROM LayoutQuestions AS Q");
                sLayoutQuestions.Append(" INNER JOIN LayoutQuestionsToAnswers AS QTA");
                sLayoutQuestions.Append(" ON Q.QuestionID = QTA.QuestionID");
                sLayoutQuestions.Append(" INNER JOIN LayoutAnswers AS A");
                sLayoutQuestions.Append(" ON QTA.AnswerID = A.AnswerID");
                // True filters on the IncludeInPref flags and false on the IncludeInGC flags. A
                // pair appears only when both the question and the answer carry the flag.
                if (Preferences)
                {
                    sLayoutQuestions.Append(" WHERE Q.IncludeInPref = 1 AND A.IncludeInPref = 1");
                }
                else
                {
                    sLayoutQuestions.Append(" WHERE Q.IncludeInGC = 1 AND A.IncludeInGC = 1");
                }
                // Ordering by question order and then answer order keeps each question's answers
                // together and in sequence.
                sLayoutQuestions.Append(" ORDER BY Q.QuestionOrder, A.AnswerOrder");

                // Fill runs on the already-open connection and leaves it open; the finally block
                // closes it.
                SqlDataAdapter da = new SqlDataAdapter(sLayoutQuestions.ToString(), sqlConn);
                DataSet ds = new DataSet();
                da.Fill(ds);
                if ((ds.Tables != null) && ds.Tables.Count > 0)
                {
                    return ds.Tables[0];
                }
            }
            finally
            {
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
            }
            // Reached only when Fill produced no table.
            return null;
        }

        /// <summary>
        /// Returns a data table containing all the user-defined MULL QA/GC preferences
        /// </summary>
        /// <returns></returns>
        public DataTable GetMullQAGCPref(bool Preferences)
        {
            // Same query shape as GetLayoutQAGCPref over the Mull tables, with identical Q_ and A_
            // aliases, so both tables come back with the same column names.
            if (!ValidPPConnectionString())
            {
                return null;
            }
            SqlConnection sqlConn = null;
            try
            {
                sqlConn = new SqlConnection(this.m_sPPlusConnectionString);
                sqlConn.Open();

                StringBuilder sMULLQuestions = new StringBuilder();
                sMULLQuestions.Append("SELECT DISTINCT Q.DisplayName AS Q_DisplayName, Q.QuestionType AS Q_Type,");
                sMULLQuestions.Append(" Q.QuestionOrder AS Q_Order, A.DisplayName AS A_DisplayName,");
                sMULLQuestions.Append(" A.FloatValue AS A_Value, A.AnswerOrder AS A_Order");
                sMULLQuestions.Append(" FROM MullQuestions AS Q");
                sMULLQuestions.Append(" INNER JOIN MullQuestionsToMullAnswers AS QTA");
                sMULLQuestions.Append(" ON Q.QuestionID = QTA.QuestionID");
                sMULLQuestions.Append(" INNER JOIN MullAnswers AS A");
                sMULLQuestions.Append(" ON QTA.AnswerID = A.AnswerID");
                if (Preferences)
                {
                    sMULLQuestions.Append(" WHERE Q.IncludeInPref = 1 AND A.IncludeInPref = 1");
                }
                else
                {
                    sMULLQuestions.Append(" WHERE Q.IncludeInGC = 1 AND A.IncludeInGC = 1");
                }
                sMULLQuestions.Append(" ORDER BY Q.QuestionOrder, A.AnswerOrder");

                SqlDataAdapter da = new SqlDataAdapter(sMULLQuestions.ToString(), sqlConn);
                DataSet ds = new DataSet();
                da.Fill(ds);
                if ((ds.Tables != null) && ds.Tables.Count > 0)
                {
                    return ds.Tables[0];
                }
            }
            finally
            {
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the ID's used for the Grille Type, Grille Pattern, and Grille Question Group group questions
        /// </summary>
        /// <param name="GrilleTypeGQID"></param>
        /// <param name="GrillePatternGQID"></param>
        /// <param name="GrilleQuestionGroupGQID"></param>
        public void GetGroupQuestionIDs(out string GrilleTypeGQID, out string GrillePatternGQID, out string GrilleQuestionGroupGQID)
        {
            // The out parameters must be assigned before returning, and they stay empty strings
            // when the connection string check fails.
            GrilleTypeGQID = "";
            GrillePatternGQID = "";
            GrilleQuestionGroupGQID = "";
            if (ValidPPConnectionString())
            {
                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    PKToolsDataAccess.PKToolsDataAccess.GetGroupQuestionIDs(conn, out GrilleTypeGQID, out GrillePatternGQID,
                                                                            out GrilleQuestionGroupGQID);
                }
            }
        }
        #endregion


        #region BrabeRen Xml
        /// <summary>
        /// Writes either preference XML or global-change XML for CONFIGURATOR_ID through one stored
        /// procedure; isPreference chooses which one.
        /// </summary>
        private bool UpdatePreferencesOrGlobalChanges(string xml, int LCID, bool isPreference)
        {
            bool isXmlSaved = false;
            using (var cpConnection = new SqlConnection(m_sBrabeRenConnectionString))
            using (var cpCommand = new SqlCommand("dbo.SavePreferencesGlobalChangesXml", cpConnection))
            {
                cpConnection.Open();
                cpCommand.CommandType = CommandType.StoredProcedure;
                cpCommand.Parameters.AddWithValue("@ConfiguratorID", CONFIGURATOR_ID);
                cpCommand.Parameters.AddWithValue("@XML", xml);
                cpCommand.Parameters.AddWithValue("@IsPreferenceXml", isPreference);
                // An LCID of -1 leaves out the @LCID parameter entirely, so the procedure is
                // called without it.
                if (LCID != -1)
                {
                    cpCommand.Parameters.AddWithValue("@LCID", LCID);
                }

                // Succeeds only when the procedure reports more than zero affected rows. A result
                // of 0 or -1 gives false and skips the follow-up call.
                isXmlSaved = cpCommand.ExecuteNonQuery() > 0;
                if (isXmlSaved)
                {
                    // The same command object is reused. The text is swapped and the parameters
                    // cleared, but CommandType stays StoredProcedure, so the second procedure runs
                    // with no arguments and its result is ignored.
                    cpCommand.CommandText = "dbo.UpdateUserLastUpdateDateAllUsers";
                    cpCommand.Parameters.Clear();
                    cpCommand.ExecuteNonQuery();
                }
            }

            return isXmlSaved;
        }

        public bool UpdateGlobalChanges(string sXML, int iLCID)
        {
            // Checks the connection string that belongs to the XML database before delegating with
            // isPreference false.
            if(!this.ValidCPConnectionString())
            {
                return false;
            }
            return this.UpdatePreferencesOrGlobalChanges(sXML, iLCID, false);
        }

        public bool UpdatePreferences(string sXML, int iLCID)
        {
            if(!this.ValidCPConnectionString())
            {
                return false;
            }
            return this.UpdatePreferencesOrGlobalChanges(sXML, iLCID, true);
        }

        public bool HasTranslatedXML(bool bIsPreference, string sCultureOption)
        {
            // The culture name is turned into an LCID, for example "en-US" becomes 1033.
            // GetCultureInfo throws for names it does not recognise.
            return HasTranslatedXML(bIsPreference, CultureInfo.GetCultureInfo(sCultureOption).LCID);
        }

        public bool HasTranslatedXML(bool bIsPreference, int iLCID)
        {
            bool boHasXml = false;
            if (!this.ValidCPConnectionString())
            {
                return false;
            }

            // Only one of two fixed column names can reach String.Format, so the column text in
            // the SQL is limited to these names.
            string sXmlField = bIsPreference == true ? "Preferences" : "GlobalChanges";
            // The CASE always produces exactly one row holding 'true' or 'false'. A row counts
            // only when its chosen column is neither NULL nor empty.
            string sql = String.Format("SELECT CASE WHEN EXISTS (SELECT LCID FROM TranslatedPrefsAndGCs WHERE LCID = @LCID AND ConfiguratorID = @ConfigID AND {0} IS NOT NULL AND {0} NOT LIKE '') THEN 'true' ELSE 'false' END", sXmlField);
            
            using (var cpConn = new SqlConnection(this.m_sBrabeRenConnectionString))
            using (var cpCommand = new SqlCommand(sql, cpConn))
            {
                cpCommand.Parameters.AddWithValue("@LCID", iLCID);
                cpCommand.Parameters.AddWithValue("@ConfigID", new Guid(CONFIGURATOR_ID));
                cpConn.Open();
                using (SqlDataReader reader = cpCommand.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        // TryParse leaves boHasXml false if the text is not a boolean.
                        bool.TryParse(reader.GetString(0), out boHasXml);
                    }
                }    
            }
            
            return boHasXml;
        }

        public string GetTranslatedXML(bool bIsPreference, string sCultureOption)
        {
            return GetTranslatedXML(bIsPreference, CultureInfo.GetCultureInfo(sCultureOption).LCID);
        }

        /// <summary>
        /// Uses the same filter as HasTranslatedXML and returns the first matching row's XML. The
        /// result is null when nothing matches or the connection string check fails.
        /// </summary>
        public string GetTranslatedXML(bool bIsPreference, int iLCID)
        {
            string sXml = null;
            if (!this.ValidCPConnectionString())
            {
                return null;
            }

            string sXmlField = bIsPreference == true ? "Preferences" : "GlobalChanges";
            string sql = String.Format("SELECT {0} FROM TranslatedPrefsAndGCs WHERE LCID = @LCID AND ConfiguratorID = @ConfigID AND {0} IS NOT NULL AND {0} NOT LIKE ''", sXmlField);

            using (var cpConn = new SqlConnection(this.m_sBrabeRenConnectionString))
            using (var cpCommand = new SqlCommand(sql, cpConn))
            {
                cpCommand.Parameters.AddWithValue("@LCID", iLCID);
                cpCommand.Parameters.AddWithValue("@ConfigID", new Guid(CONFIGURATOR_ID));
                cpConn.Open();
                // CloseConnection closes the connection as soon as the reader is disposed, which
                // happens before the outer using disposes cpConn.
                using (SqlDataReader reader = cpCommand.ExecuteReader(CommandBehavior.CloseConnection))
                {
                    if (reader.Read())
                    {
                        sXml = reader.GetString(0);
                    }
                } 
            }
            
            return sXml;
        }

        /// <summary>
        /// Reads the untranslated XML from Configurators without any connection string check. A
        /// missing row or a NULL column yields String.Empty, whereas GetTranslatedXML yields null
        /// in that case.
        /// </summary>
        public string GetPreferencesOrGlobalChangesXml(bool isPreference)
        {
            using(var cpConn = new SqlConnection(m_sBrabeRenConnectionString))
            {
                cpConn.Open();
                using (var cpCommand = cpConn.CreateCommand())
                {
                    string sColumnName = isPreference ? "Preferences" : "GlobalChanges";
                    cpCommand.CommandText = "select " + sColumnName + " from Configurators where ConfiguratorID = @ConfiguratorID";
                    cpCommand.Parameters.AddWithValue("@ConfiguratorID", new System.Guid(CONFIGURATOR_ID));
                    using (SqlDataReader cpReader = cpCommand.ExecuteReader())
                    {
                        if (cpReader.Read() && cpReader.IsDBNull(0) == false)
                        {
                            return cpReader.GetString(0);
                        }
                    }
                }
            }
            
            return String.Empty;
        }


        #endregion

        #region Limitations
        /// <summary>
        /// Returns all limitations
        /// </summary>
        /// <returns></returns>
        public LimitationList GetAllLimitations()
        {
            // An empty clause means no WHERE is appended, so every row in Limitations is read.
            return GetLimitations(string.Empty);
        }

        public LimitationList GetLimitationsByType(LimitationTypes eType)
        {
            // The clause is built from the enum's integer value; a member with value 2 gives
            // "WHERE LimitationType = 2".
            return GetLimitations("WHERE LimitationType = " + Convert.ToString((int)eType));
        }

        private LimitationList GetLimitations(string WhereClause)
        {
            if (!this.ValidPPConnectionString())
            {
                return null;
            }
            LimitationList limitationList = new LimitationList();
            // Templates are loaded once here and reused for every value row, rather than being
            // looked up per ID.
            TemplateList templateCache = this.GetAllTemplates();

            using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                conn.Open();
                string queryLimitations = "SELECT * FROM Limitations";
                if (!string.IsNullOrEmpty(WhereClause))
                {
                    queryLimitations += " " + WhereClause;
                }

                // The reader is closed before the values are loaded. The same connection is reused
                // for those queries, and one connection can hold only one open reader unless
                // multiple active result sets are enabled.
                using (SqlDataReader reader = new SqlCommand(queryLimitations, conn).ExecuteReader())
                {
                    while (reader.Read())
                    {
                        Limitation limitation = new Limitation();
                        limitation.ID = (int)reader["ID"];
                        limitation.BackendName = (string)reader["BackendName"];
                        // Convert.ToInt32 accepts any integer column type before the enum cast.
                        // The bool casts, by contrast, need non-null bit columns.
                        limitation.LimitationType = (LimitationTypes)Convert.ToInt32(reader["LimitationType"]);
                        limitation.UserType = (LimitationUserTypes)Convert.ToInt32(reader["UserType"]);
                        limitation.Standard = (bool)reader["StandardLimitation"];
                        limitation.Visible = (bool)reader["Visible"];
                        limitation.ValueIsNumeric = (bool)reader["ValueIsNumeric"];
                        limitationList.Add(limitation);
                    }
                }

                //getcorresponding limitationValues
                foreach (Limitation limitation in limitationList)
                {
                    // Runs one LimitationValues query per limitation on the connection that is
                    // still open.
                    limitation.Values = GetLimitationValues(limitation, templateCache, conn);
                }
            }
            return limitationList;
        }

        /// <summary>
        /// Returns null rather than an empty list when the ID is 0 or negative, when the connection
        /// string check fails, or when no rows exist, so a limitation's Values can be null.
        /// </summary>
        private LimitationValueList GetLimitationValues(Limitation limitation, TemplateList templateCache, SqlConnection conn)
        {
            if (!this.ValidPPConnectionString() || limitation.ID <= 0)
            {
                return null;
            }

            LimitationValueList limitationValueList = null;
            using (SqlDataReader reader = new SqlCommand("SELECT * FROM LimitationValues WHERE LimitationID = " + limitation.ID.ToString(), conn).ExecuteReader())
            {
                while (reader.Read())
                {
                    if (limitationValueList == null)
                    {
                        limitationValueList = new LimitationValueList();
                    }

                    LimitationValue limitationValue = new LimitationValue();
                    limitationValue.Limitation = limitation;
                    limitationValue.ID = (int)reader["ID"];
                    // Each of the five ID columns is resolved to a template of its own type
                    // through the shared cache.
                    limitationValue.Series = GetTemplateByTypeAndID(TemplateTypes.Series, (int)reader["SeriesID"], true, templateCache);
                    limitationValue.ProductType = GetTemplateByTypeAndID(TemplateTypes.ProductType, (int)reader["ProductTypeID"], true, templateCache);
                    limitationValue.Shape = GetTemplateByTypeAndID(TemplateTypes.Shape, (int)reader["ShapeID"], true, templateCache);
                    limitationValue.ProductConfiguration = GetTemplateByTypeAndID(TemplateTypes.ProductConfiguration, (int)reader["ProductConfigurationID"], true, templateCache);
                    limitationValue.BaseProductType = GetTemplateByTypeAndID(TemplateTypes.BaseProductType, (int)reader["BaseProductTypeID"], true, templateCache);
                    limitationValue.Value = (string)reader["LimitationValue"];
                    float theFloat;
                    // Numeric values are parsed with invariant rules and written back with the
                    // current culture. Stored "1.50" becomes "1.5" under en-US and "1,5" under
                    // de-DE. Text that does not parse is kept unchanged.
                    if (limitationValue.Limitation.ValueIsNumeric && float.TryParse(limitationValue.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out theFloat))
                    {
                        limitationValue.Value = theFloat.ToString();
                    }
                    // Cleared after every other property is set, so a value that was just loaded
                    // starts out unflagged.
                    limitationValue.NeedsToBeUpdated = false;
                    limitationValueList.Add(limitationValue);
                }
            }
            return limitationValueList;
        }
        #endregion
    }
}
