/*
 * Supplies an IDbConnection that is either borrowed from the caller or opened as a SqlConnection
 * from a connection string on first access to Connection. The m_bDisposeConnection flag records
 * ownership, so Dispose releases only a connection this object opened itself and never one passed
 * in.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRia.Data
{
    internal class OnDemandConnection : IDisposable
    {
        IDbConnection m_oConnection;
        bool m_bDisposeConnection;
        string m_sConnectionString;

        public System.Data.IDbConnection Connection
        {
            get 
            {
                if (m_oConnection == null)
                {
                    // If Open throws, the new connection is disposed and the exception rethrown,
                    // leaving m_oConnection null so the next access tries again.
                    SqlConnection oConnection = new SqlConnection(m_sConnectionString);
                    try
                    {
                        oConnection.Open();
                    }
                    catch
                    {
                        oConnection.Dispose();
                        throw;
                    }
                    m_oConnection = oConnection;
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
            if (m_bDisposeConnection && m_oConnection != null)
            {
                m_oConnection.Dispose();
                // Clearing the field means a later access to Connection opens a fresh connection
                // from the stored string.
                m_oConnection = null;
            }
        }
    }
}
