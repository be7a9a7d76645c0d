using System.Data;
using System.Data.Common;

namespace ZALDETIA.LocalDataAccess
{
    public partial class clsDataAccess
    {
        /// <summary>The connection string of the local database, with its password.</summary>
        public string ConnectionString
        {
            get { return DBFactory.GetConnectionString(m_eBraberenDBType, m_sDatabasePath, DBSecurity.GetLocalDBPassword(m_eBraberenDBType, m_sDatabasePath)); }
        }

        /// <summary>The users of the local database (UserID, UserName, LastServerLogin), in the first table.</summary>
        public DataSet GetAllUsers()
        {
            DataSet users = new DataSet();
            using (DbConnection connection = GetDBConnection())
            using (DbCommand command = DBFactory.GetCommand(m_eBraberenDBType, "SELECT UserID, UserName, LastServerLogin FROM Users ORDER BY UserName", connection))
            {
                DBFactory.GetDataAdapter(m_eBraberenDBType, command).Fill(users);
            }
            return users;
        }
    }
}
