/*
 * Reads unit-test reference data from a local database file, either a Jet .mdb opened through OLE
 * DB or a SQLite .db3. Initialize must run before anything else. It checks that the file exists,
 * picks the provider from the extension, builds a connection string with a password derived for
 * that provider, opens the one connection every query shares and reads the schema version. The
 * query methods lock on the instance and return window sets, fully configured quick codes,
 * quick-code XML and numeric answer values. Template operations throw in this mode.
 */
namespace WeltaRia
{
    #region Using Directives
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.OleDb;
    using System.Data.SQLite;
    using System.IO;
    using System.Text;

    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.PKConformanceRules;
    using TormeVex.Security;

    #endregion

    public class UnitTestLocalDataAccess : IUnitTestDataAccess, IDisposable
    {
        /// <summary>
        /// Shared by all five template methods, which throw NotImplementedException with this text
        /// instead of touching the database.
        /// </summary>
        private const string TemplatesNotSupportedMessage = "Unit Test Templates are not supported in local mode. Please login with a user that has remote access.";

        /// <summary>
        /// The single connection every query runs on; it stays null until Initialize assigns it, so
        /// calling a query method first fails.
        /// </summary>
        private IDbConnection pplusConn;
        /// <summary>
        /// Set in Initialize from the file extension, and it must be set before GetLocalDBPassword
        /// runs because that method switches on it.
        /// </summary>
        private DataProviderType m_ProviderType;
        /// <summary>
        /// Written once at the end of Initialize through the private setter; stays at the enum
        /// default if the DBSchema query fails.
        /// </summary>
        private DBSchemaVersions dbSchemaVersion;

        public DBSchemaVersions DBSchemaVersion
        {
            get { return dbSchemaVersion; }
            private set { dbSchemaVersion = value; }
        }

        /// <summary>
        /// Turned back into a string only by GetLocalDBPasswordForSQLLite when it derives the
        /// SQLite password.
        /// </summary>
        private byte[] m_btPKDatKey = Encoding.UTF8.GetBytes("PK_DAT_KEY_PLACEHOLDER");

        public UnitTestLocalDataAccess()
        {
        }

        /// <summary>
        /// Returns every window set ordered by ID, or with VisibleUnitsOnly only those whose treeid
        /// is above zero, which leaves out rows with tree ID 0 or below.
        /// </summary>
        public clsNameValueList GetAllWSID(bool VisibleUnitsOnly)
        {
            lock (this)
            {
                string sql;
                clsNameValueList list = new clsNameValueList();
                if (VisibleUnitsOnly)
                {
                    sql = "select windowsetid, name from windowsets where treeid > 0 order by windowsetid";
                }
                else
                {
                    sql = "select windowsetid, name from windowsets order by windowsetid";
                }

                using (IDbCommand command = pplusConn.CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = sql;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            clsNameValue item = new clsNameValue();
                            // The direct cast requires a non-null Name; a DBNull value would throw
                            // InvalidCastException.
                            item.Name = (string)reader["Name"];
                            // Convert.ToInt32 accepts whichever integer type the provider returns
                            // for the ID column, and the value is stored as its decimal string.
                            item.Value = Convert.ToInt32(reader["Windowsetid"]).ToString();
                            list.Add(item);
                        }
                    }
                }

                return list;
            }
        }

        /// <summary>
        /// Not locked, so it should finish before other threads call the query methods; calling it
        /// again replaces the connection without disposing the old one.
        /// </summary>
        public void Initialize(string DataBasePath)
        {
            VerifyDataBase(DataBasePath);
            FileInfo fileInfo = new FileInfo(DataBasePath);
            // The comparison is case-insensitive through ToUpper, for example "C:\data\Local.db3"
            // gives ".DB3" and selects SQLite; any other extension throws.
            string extension = fileInfo.Extension.ToUpper();
            if (extension == ".MDB")
            {
                m_ProviderType = DataProviderType.OleDb;
                pplusConn = new OleDbConnection();
            }
            else if (extension == ".DB3")
            {
                m_ProviderType = DataProviderType.SQLite;
                pplusConn = new SQLiteConnection() { ParseViaFramework = true };
            }
            else
            {
                throw new Exception("Unable to determine local database type for " + DataBasePath);
            }

            // The password lookup depends on m_ProviderType, which is why the provider is chosen
            // first; the connection must be open before the schema query on the next line.
            string connectionString = GetConnectionString(m_ProviderType, DataBasePath, GetLocalDBPassword(DataBasePath));
            pplusConn.ConnectionString = connectionString;
            pplusConn.Open();
            DBSchemaVersion = GetDBSchemaVersion();
        }

        /// <summary>
        /// Disposes the connection under the same lock the queries take, so it waits for a running
        /// query to finish.
        /// </summary>
        public void Dispose()
        {
            lock (this)
            {
                if (pplusConn != null)
                {
                    pplusConn.Dispose();
                }
            }
        }

        private void VerifyDataBase(string sDataBasePath)
        {
            if (!File.Exists(sDataBasePath))
            {
                throw new FileNotFoundException("Database " + sDataBasePath + " is missing");
            }
        }

        /// <summary>
        /// A null or empty password leaves the password clause out entirely, so a database without
        /// a password opens with the plain form.
        /// </summary>
        private string GetConnectionString(DataProviderType providerType, string Path, string dbPassword)
        {
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    if (dbPassword != null && dbPassword.Length > 0)
                    {
                        return "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=" + dbPassword + ";Data Source=" + Path + ";";
                    }
                    return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + Path + ";";
                case DataProviderType.SQLite:
                    if (dbPassword != null && dbPassword.Length > 0)
                    {
                        return "Data Source=" + Path + ";Version=3;New=True;Compress=True;Password=" + dbPassword + ";";
                    }
                    return "Data Source=" + Path + ";Version=3;New=True;Compress=True;";
                // Not reached from Initialize, which throws for any extension other than .MDB or
                // .DB3 before calling this.
                default:
                    return null;
            }
        }

        /// <summary>
        /// Reads only the first row of DBSchema and casts its integer to the enum; no rows, or any
        /// error such as a missing table, leaves the default value.
        /// </summary>
        protected DBSchemaVersions GetDBSchemaVersion()
        {
            DBSchemaVersions version = default(DBSchemaVersions);
            using (IDbCommand command = pplusConn.CreateCommand())
            {
                command.CommandType = CommandType.Text;
                command.CommandText = "SELECT SchemaVersion FROM DBSchema";
                // Every exception from the query is swallowed here, so an older file without the
                // DBSchema table still initializes.
                try
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            version = (DBSchemaVersions)reader.GetInt32(0);
                        }
                    }
                }
                catch
                {
                }
            }

            return version;
        }

        /// <summary>
        /// ConfigurableParts selects type 0 rows plus rows with no type, otherwise type 1 rows;
        /// every item is tagged FullyConfigured whichever branch ran.
        /// </summary>
        public QuickCodeList GetAllConfiguredQuickCodes(bool ConfigurableParts)
        {
            QuickCodeList quickCodes = new QuickCodeList();
            lock (this)
            {
                string sql = "SELECT QuickCode, ID, Description FROM FullyConfiguredQuickCodes WHERE QuickCodeType = ";
                if (ConfigurableParts)
                {
                    sql += "0 OR QuickCodeType IS NULL";
                }
                else
                {
                    sql += "1";
                }

                using (IDbCommand command = pplusConn.CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = sql;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            QuickCode quickCode = new QuickCode();
                            quickCode.Code = reader["QuickCode"].ToString();
                            // The ID column must hold text in GUID format, otherwise the Guid
                            // constructor throws FormatException.
                            quickCode.ID = new Guid(reader["ID"].ToString());
                            quickCode.Description = reader["Description"].ToString();
                            quickCode.QuickCodeType = QuickCodeTypes.FullyConfigured;
                            quickCodes.Add(quickCode);
                        }
                    }
                }

                return quickCodes;
            }
        }

        /// <summary>
        /// Prefers the compressed XMLComp column, unzipping it, and falls back to the plain XML
        /// column. It returns an empty string when no row matches or both columns are null.
        /// </summary>
        public string GetConfiguredQuickCodeXML(string QuickCodeID)
        {
            lock (this)
            {
                string xml = "";
                string sql = "SELECT XML, XMLComp FROM FullyConfiguredQuickCodes WHERE ID = @ID";
                using (IDbCommand command = pplusConn.CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = sql;
                    IDbDataParameter idParameter = command.CreateParameter();
                    idParameter.ParameterName = "@ID";
                    idParameter.DbType = DbType.String;
                    // A null ID is sent as DBNull, and because "= NULL" matches no row in SQL the
                    // result is then the empty string.
                    idParameter.Value = (object)QuickCodeID ?? DBNull.Value;
                    command.Parameters.Add(idParameter);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (reader["XMLComp"] != DBNull.Value)
                            {
                                xml = Zip.UnZipData((byte[])reader["XMLComp"]);
                            }
                            else if (reader["XML"] != DBNull.Value)
                            {
                                xml = reader["XML"].ToString();
                            }
                        }
                    }

                    return xml;
                }
            }
        }

        /// <summary>
        /// This and the next four template methods always throw, since templates need remote
        /// access.
        /// </summary>
        public DataTable GetAllUnitTestTemplates(bool IncludeInactive, bool filterByUsers, Guid userID)
        {
            throw new NotImplementedException(TemplatesNotSupportedMessage);
        }

        public void SaveUnitTestTemplate(UnitTestOptions oOptions)
        {
            throw new NotImplementedException(TemplatesNotSupportedMessage);
        }

        public void DeactivateUnitTestTemplate(int iUnitTestTemplateID)
        {
            throw new NotImplementedException(TemplatesNotSupportedMessage);
        }

        public PKConformanceRuleList GetPKConformanceRulesForUnitTestTemplate(int unitTestTemplateID)
        {
            throw new NotImplementedException(TemplatesNotSupportedMessage);
        }

        public UnitTestOptions GetUnitTestTemplate(int unitTestTemplateID)
        {
            throw new NotImplementedException(TemplatesNotSupportedMessage);
        }

        /// <summary>
        /// Starts the recursive walk at tree node 0 and holds the lock for the whole walk, because
        /// BuildWindowSetList takes no lock itself.
        /// </summary>
        public clsNameValueList GetWindowsetsInTreeOrder()
        {
            lock (this)
            {
                clsNameValueList windowsets = new clsNameValueList();
                BuildWindowSetList(0, windowsets);
                return windowsets;
            }
        }

        /// <summary>
        /// Visits children before the node's own window sets. For example, if node 0 has children 5
        /// and 7 by TreeOrder and 5 has child 9, the list is 9's sets, then 5's, 7's and finally
        /// 0's, each group ordered by fldOrder.
        /// </summary>
        private void BuildWindowSetList(int parentID, clsNameValueList windowsets)
        {
            // Child IDs are read in full first, so the reader is closed before the nested calls
            // run their queries on the same connection.
            List<int> childIDs = new List<int>();
            string sql = "select ID from tree where parent = " + parentID.ToString() + " order by TreeOrder";
            using (IDbCommand command = pplusConn.CreateCommand())
            {
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        childIDs.Add(reader.GetInt32(0));
                    }
                }
            }

            foreach (int childID in childIDs)
            {
                BuildWindowSetList(childID, windowsets);
            }

            sql = "select WindowSetID, Name from WindowSets where TreeID = " + parentID.ToString() + " order by fldOrder";
            using (IDbCommand command = pplusConn.CreateCommand())
            {
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        windowsets.Add(new clsNameValue() { Value = reader.GetInt32(0).ToString(), Name = reader.GetString(1) });
                    }
                }
            }
        }

        /// <summary>
        /// Returns the distinct FloatValue answers, ascending, for questions of type 0 in the given
        /// window set; rows with a null value are skipped.
        /// </summary>
        public List<double> GetNumberWideAnswerValuesForWindowSet(int windowSetID)
        {
            List<double> values = new List<double>();
            // The lock covers the whole using block, so command creation and reading happen while
            // the instance is held.
            lock (this)
            using (IDbCommand command = pplusConn.CreateCommand())
            {
                command.CommandType = CommandType.Text;
                StringBuilder sql = new StringBuilder();
                sql.AppendLine("SELECT DISTINCT LA.FloatValue ");
                // Jet SQL needs the parentheses to chain more than one JOIN; SQLite accepts the
                // same form.
                sql.AppendLine("FROM ((LayoutAnswers AS LA) ");
                sql.AppendLine("INNER JOIN LayoutQuestionsToAnswers AS LQTA ON LQTA.AnswerID = LA.AnswerID) ");
                sql.AppendLine("INNER JOIN LayoutQuestions AS LQ ON LQ.QuestionID = LQTA.QuestionID ");
                sql.AppendLine("WHERE LQTA.WindowSetID = @WindowSetID ");
                sql.AppendLine("AND LQ.LayoutQuestionType = 0");
                sql.AppendLine("ORDER BY LA.FloatValue ");
                command.CommandText = sql.ToString();

                IDbDataParameter parameter = command.CreateParameter();
                parameter.ParameterName = "@WindowSetID";
                parameter.DbType = DbType.Int32;
                parameter.Value = windowSetID;
                command.Parameters.Add(parameter);

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        if (reader["FloatValue"] != DBNull.Value)
                        {
                            values.Add(Convert.ToDouble(reader["FloatValue"]));
                        }
                    }
                }
            }

            return values;
        }

        /// <summary>
        /// For OLE DB this returns a fixed string; for SQLite the password is read from a file next
        /// to the database.
        /// </summary>
        private string GetLocalDBPassword(string DataBasePath)
        {
            switch (m_ProviderType)
            {
                case DataProviderType.OleDb:
                    return "LOCAL_DB_PASSWORD_PLACEHOLDER";
                case DataProviderType.SQLite:
                    return GetLocalDBPasswordForSQLLite(DataBasePath);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Without PKInfo.dat beside the database the password is empty, so GetConnectionString
        /// omits the password clause.
        /// </summary>
        private string GetLocalDBPasswordForSQLLite(string DataBasePath)
        {
            string password = string.Empty;
            string pkInfoPath = Path.Combine(Path.GetDirectoryName(DataBasePath), "PKInfo.dat");
            if (File.Exists(pkInfoPath))
            {
                // The key bytes become a string, pass through
                // XOREncryptorDecryptor.EncryptDecrypt, and the result builds the Encryption
                // object that decrypts the PKInfo.dat contents into the password.
                password = new Encryption(XOREncryptorDecryptor.EncryptDecrypt(Encoding.UTF8.GetString(m_btPKDatKey))).Decrypt(pkInfoPath);
            }
            return password;
        }
    }
}
