/*
 * Returns a local database password chosen by database type: SQL Server gets a fixed string,
 * SQLite gets one decrypted from a PKInfo.dat file beside the database, and other types get null.
 * For SQLite, the UTF-8 text of m_btPKDatKey passes through XOREncryptorDecryptor to form the key
 * given to Encryption.
 */
using System.Text;
using System.IO;

using TormeVex;
using TormeVex.Brands;
using TormeVex.Security;

namespace ZALDETIA.LocalDataAccess
{
    static class DBSecurity
    {
        static internal string GetLocalDBPassword(BrandDatabaseType DbType, string dbName)
        {
            switch (DbType)
            {
                case BrandDatabaseType.SqlServer:
                    return "<local-db-password>";
                case BrandDatabaseType.SqlLite:
                    return GetLocalDBPasswordForSQLLite(dbName);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Returns an empty string, not null, when PKInfo.dat is missing, so callers can tell this
        /// case apart from an unsupported type.
        /// </summary>
        static internal string GetLocalDBPasswordForSQLLite(string dbName)
        {
            string m_strPassword = string.Empty;
            // PKInfo.dat is looked for in the folder that holds dbName, joined with a backslash.
            if (System.IO.File.Exists(System.IO.Path.GetDirectoryName(dbName) + "\\PKInfo.dat"))
            {
                Encryption encryption = new Encryption(XOREncryptorDecryptor.EncryptDecrypt(System.Text.Encoding.UTF8.GetString(m_btPKDatKey)));
                m_strPassword = encryption.Decrypt(System.IO.Path.GetDirectoryName(dbName) + "\\PKInfo.dat");
            }
            return m_strPassword;
        }

        internal static byte[] m_btPKDatKey = System.Text.Encoding.UTF8.GetBytes("<pk-dat-key>");
    }
}
