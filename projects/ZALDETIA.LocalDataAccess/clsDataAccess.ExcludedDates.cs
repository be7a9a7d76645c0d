/*
 * Loads every no-ship day from the local ExcludedDates table into an ExcludedDatesList. It does
 * this under the shared lock on a fresh connection.
 */
using System;
using System.Data.Common;
using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>The days on which nothing ships, kept in the local database's ExcludedDates table.</summary>
    public partial class clsDataAccess
    {
        public ExcludedDatesList GetAllExcludedDates()
        {
            lock (m_oLockObject)
            {
                ExcludedDatesList list = new ExcludedDatesList();
                using (DbConnection connection = GetDBConnection())
                {
                    // With no parameters to bind, the command comes straight from DBFactory for
                    // the configured database type instead of through Command. Rows carry no ORDER
                    // BY, so their order is not fixed.
                    using (DbCommand command = DBFactory.GetCommand(m_eBraberenDBType, "select ID, ExcludedDay from ExcludedDates", connection))
                    using (DbDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            list.Add(new ExcludedDates { ID = Convert.ToInt32(reader["ID"]), ExcludedDay = Convert.ToDateTime(reader["ExcludedDay"]) });
                        }
                    }
                }
                return list;
            }
        }
    }
}
