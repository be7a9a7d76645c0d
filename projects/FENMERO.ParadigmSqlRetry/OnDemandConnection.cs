/*
 * Gives callers an IDbConnection that is either handed in ready-made or, when built from a
 * connection string, created as a SqlConnection and opened only on the first read of Connection,
 * so work that never touches it opens nothing.
 */
using System;
using System.Data;

namespace FENMERO.ParadigmSqlRetry
{
    public class OnDemandConnection : IDisposable
    {
        private IDbConnection m_oConnection;
        private bool m_bDisposeConnection;
        private string m_sConnectionString;

        public IDbConnection Connection
        {
            get
            {
                if (m_oConnection == null)
                {
                    m_oConnection = new System.Data.SqlClient.SqlConnection(m_sConnectionString);
                    m_oConnection.Open();
                }
                return m_oConnection;
            }
        }

        public OnDemandConnection(IDbConnection Connection)
        {
            m_oConnection = Connection;
            m_bDisposeConnection = false;
        }

        public OnDemandConnection(string ConnectionString)
        {
            m_sConnectionString = ConnectionString;
            m_bDisposeConnection = true;
        }

        public void Dispose()
        {
            // Only a connection this class created from a string is disposed here, and a supplied
            // one stays the caller's to close.
            if (m_bDisposeConnection && m_oConnection != null)
            {
                m_oConnection.Dispose();
                m_oConnection = null;
            }
        }
    }

}
