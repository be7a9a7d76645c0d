using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Diagnostics;

namespace ZALDETIA.EvlaRa
{
    /// <summary>
    /// The database and FTP steps the EvlaRa agents share. A method that fails keeps its exception in Error.
    /// </summary>
    public class SharedLibrary
    {
        private Exception m_eError = null;

        public Exception Error
        {
            get { return m_eError; }
        }

        /// <summary>Returns an open connection; the caller closes it.</summary>
        public SqlConnection GetSQLConnection(string connectionString)
        {
            SqlConnection oSqlConn = new SqlConnection(connectionString);
            oSqlConn.Open();
            return oSqlConn;
        }

        /// <summary>Sets the quote's dealer integration status, kept in Quotes.Field5.</summary>
        public bool UpdateQuoteDealerIntegrationStatus(string quoteID, string status, string connectionString)
        {
            m_eError = null;

            try
            {
                using (SqlConnection oSqlConn = GetSQLConnection(connectionString))
                using (SqlCommand oSqlComm = new SqlCommand("UPDATE Quotes SET Field5 = @Status WHERE QuoteID = @QuoteID", oSqlConn))
                {
                    oSqlComm.Parameters.AddWithValue("@Status", status);
                    oSqlComm.Parameters.AddWithValue("@QuoteID", quoteID);
                    oSqlComm.ExecuteNonQuery();
                }

                return true;
            }
            catch (Exception err)
            {
                m_eError = err;
                return false;
            }
        }

        /// <summary>Reports a failed step of one quote, with its exception when there is one.</summary>
        public void SetErrorOnQuote(string quoteID, string connectionString, string message, Exception error)
        {
            Trace.TraceError("QuoteID " + quoteID + ": " + message + (error == null ? "" : Environment.NewLine + error.ToString()));
        }

        /// <summary>
        /// Uploads the file. The connection string names RemoteHost, RemotePort, RemoteUser,
        /// RemotePassword and RemotePath (the remote folder), as "RemoteHost=ftp.example;RemoteUser=u;...".
        /// </summary>
        public bool SendFileToFTP(string fileName, string ftpConnectionString)
        {
            m_eError = null;
            FileTransferProtocol ftp = new FileTransferProtocol();

            try
            {
                DbConnectionStringBuilder oSettings = new DbConnectionStringBuilder();
                oSettings.ConnectionString = ftpConnectionString;

                ftp.IsLogging = false;
                ftp.RemoteHost = Setting(oSettings, "RemoteHost", ftp.RemoteHost);
                ftp.RemotePort = int.Parse(Setting(oSettings, "RemotePort", ftp.RemotePort.ToString()));
                ftp.RemoteUser = Setting(oSettings, "RemoteUser", ftp.RemoteUser);
                ftp.RemotePassword = Setting(oSettings, "RemotePassword", ftp.RemotePassword);
                ftp.Login();

                string sRemotePath = Setting(oSettings, "RemotePath", "");

                if (sRemotePath.Length > 0)
                {
                    ftp.ChangeDirectory(sRemotePath);
                }

                ftp.BinaryMode = false;
                ftp.UploadFile(fileName);
                ftp.CloseConnection();

                return true;
            }
            catch (Exception err)
            {
                m_eError = err;
                return false;
            }
        }

        private static string Setting(DbConnectionStringBuilder settings, string key, string defaultValue)
        {
            object oValue;
            return settings.TryGetValue(key, out oValue) ? oValue.ToString() : defaultValue;
        }
    }
}
