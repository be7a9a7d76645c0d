/*
 * Runs a query against a local SQL Server Compact file and returns its rows, reporting failure as
 * a table rather than an exception.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;





namespace AlnoTix
{
    public class AlnoTix
    {
        /// <summary>
        /// Fixed at construction from the working directory at that time.
        /// </summary>
        private string sSDFPath = System.Environment.CurrentDirectory + (@"\Braberen.sdf");
        public DataTable QueryLocalData(string sQuery)
        {
            DataTable dt = new DataTable();
            SqlCeConnection DBConn = null;
            SqlCeDataAdapter SQLAdapter = null;
            try
            {
                DBConn = new SqlCeConnection("Persist Security Info=False;Data Source='" + sSDFPath + "';Password='<password>';");
                SQLAdapter = new SqlCeDataAdapter(sQuery, DBConn);
                // Fill opens and closes the connection itself.
                SQLAdapter.Fill(dt);
            }
            catch (Exception ex)
            {
                // Discards partial rows; callers detect failure by an "ERROR" column holding the
                // message.
                dt = new DataTable();
                dt.Columns.Add(new DataColumn("ERROR", System.Type.GetType("System.String")));
                dt.Rows.Add(ex.Message);
            }
            finally
            {
                // Disposes on success and failure alike.
                if (SQLAdapter != null)
                    SQLAdapter.Dispose();
                if (DBConn != null)
                    DBConn.Dispose();
            }
            return dt;
        }
    }
}
