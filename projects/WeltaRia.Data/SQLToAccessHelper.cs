using System.Data;
using System.IO;
using TormeVex;
using ZALDETIA.LocalDataAccess;

namespace WeltaRia.Data
{
    /// <summary>
    /// The "SQL to Access" databases a PK reads beside the brand database: an Access file
    /// (.mdb) whose SQLite copy (.db3), when the folder holds one, is read instead.
    /// </summary>
    internal static class SQLToAccessHelper
    {
        /// <summary>The relative path with the .db3 extension when that file is in the folder, else as given.</summary>
        internal static string UpdateFileNameAndExtensionForSqlToAccessRelativePath(string relativePath, string folder)
        {
            string db3 = Path.ChangeExtension(relativePath, ".db3");
            string full = Path.Combine(folder ?? string.Empty, db3.Trim().TrimStart('\\').Replace('\\', Path.DirectorySeparatorChar));
            return File.Exists(full) ? db3 : relativePath;
        }

        /// <summary>Opens the database at folder + path with its provider; the password is the local database's.</summary>
        internal static IDbConnection GetSQLToAccessDBConnection(string relativePath, string rootLocalDbPath, string folder, string passwordAccessKey)
        {
            string path = Path.Combine(folder, relativePath.TrimStart('\\').Replace('\\', Path.DirectorySeparatorChar));
            DataProviderType providerType = DBFactory.GetDataProviderType(path);
            IDbConnection connection = DBFactory.GetConnection(providerType, DBFactory.GetConnectionString(providerType, path, DBFactory.GetPassword(providerType, path)));
            connection.Open();
            return connection;
        }
    }
}
