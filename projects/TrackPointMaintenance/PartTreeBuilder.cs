using System.Data;
using System.Data.SqlClient;

namespace TrackPointMaintenance
{
    /// <summary>
    /// Rebuilds the parts database's part tree after parts changed (no given file holds it). As with the
    /// scheduler's data access, the server's stored procedure of the call's name holds the work;
    /// it runs on the caller's connection and transaction.
    /// </summary>
    public class PartTreeBuilder
    {
        private readonly SqlConnection m_oConnection;
        private readonly SqlTransaction m_oTransaction;
        private readonly bool m_bIncremental;

        public PartTreeBuilder(SqlConnection Connection, SqlTransaction Transaction, bool Incremental)
        {
            m_oConnection = Connection;
            m_oTransaction = Transaction;
            m_bIncremental = Incremental;
        }

        public void RebuildTree()
        {
            SqlCommand command = new SqlCommand("RebuildPartTree", m_oConnection, m_oTransaction) { CommandType = CommandType.StoredProcedure };
            command.Parameters.AddWithValue("@Incremental", m_bIncremental);
            command.ExecuteNonQuery();
        }
    }
}
