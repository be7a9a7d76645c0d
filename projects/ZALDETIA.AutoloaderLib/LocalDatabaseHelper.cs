/*
 * Stores and reads back the passwords of local databases. Two of its methods write a password into
 * a file with Encryption's default key. Another decrypts a password sent by the server with
 * Symmetric and a fixed key, and two more read and replace rows of the LocalDatabases table
 * through parameterised DBFactory commands. Data carries bytes and their UTF-8 text between these
 * parts.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Security.Cryptography;
using System.Text;

namespace ZALDETIA.AutoloaderLib
{
    /// <summary>
    /// Passwords of the local databases: in encrypted .dat files beside them, and the SQL-to-Access
    /// database passwords in the LocalDatabases table of the local Braberen database.
    /// </summary>
    public static class LocalDatabaseHelper
    {
        private const string SQL_TO_ACCESS_PASSWORD_KEY = "<SQL_TO_ACCESS_PASSWORD_KEY>";

        public static string BuildSQLiteConnectionString(string path, string password)
        {
            return DBFactory.GetConnectionString(DataProviderType.SQLite, path, password);
        }

        /// <summary>A SQL-to-Access password as the server sends it (Rijndael).</summary>
        public static string DecryptSQLToAccessPassword(byte[] encrypted)
        {
            // The constant's UTF-8 bytes are the key, and true selects an all-zero IV; the
            // decrypted bytes are read as UTF-8.
            return new Symmetric(Symmetric.Provider.Rijndael, true) { Key = new Data(SQL_TO_ACCESS_PASSWORD_KEY) }.Decrypt(new Data(encrypted)).Text;
        }

        public static void SaveBraberenLocalDBPasswordToFile(string fileName, string password)
        {
            // Overwrites the file; the default-key Encryption's Decrypt reads it back.
            new Encryption().Encrypt(password, fileName);
        }

        public static void SaveReportLocalDBPasswordToFile(string fileName, string password)
        {
            // Same format and key as the Braberen password file.
            new Encryption().Encrypt(password, fileName);
        }

        public static string GetSQLToAccessPasswordFromDB(DataProviderType providerType, string connectionString, string dbPath, string passwordAccessKey)
        {
            using (DbConnection connection = DBFactory.GetConnection(providerType, connectionString))
            {
                connection.Open();
                DbCommand command = DBFactory.GetCommand(providerType, "SELECT Password FROM LocalDatabases WHERE DBPath = @DBPath AND PasswordAccessKey = @PasswordAccessKey", connection);
                command.Parameters.Add(DBFactory.GetParameter(providerType, "@DBPath", dbPath));
                command.Parameters.Add(DBFactory.GetParameter(providerType, "@PasswordAccessKey", passwordAccessKey));
                object password = command.ExecuteScalar();
                // No row gives null and a NULL Password gives DBNull; both come back as an empty
                // string, so callers cannot tell them apart.
                return password == null || password is DBNull ? string.Empty : password.ToString();
            }
        }

        public static void SaveSQLToAccessPasswordToDB(DataProviderType providerType, string connectionString, string dbPath, string password, string passwordAccessKey)
        {
            using (DbConnection connection = DBFactory.GetConnection(providerType, connectionString))
            {
                connection.Open();
                // The delete matches on DBPath alone, so every earlier row for the path goes
                // whatever its access key, leaving one row per path after the insert.
                DbCommand delete = DBFactory.GetCommand(providerType, "DELETE FROM LocalDatabases WHERE DBPath = @DBPath", connection);
                delete.Parameters.Add(DBFactory.GetParameter(providerType, "@DBPath", dbPath));
                delete.ExecuteNonQuery();
                DbCommand insert = DBFactory.GetCommand(providerType, "INSERT INTO LocalDatabases (DBPath, Password, PasswordAccessKey) VALUES (@DBPath, @Password, @PasswordAccessKey)", connection);
                insert.Parameters.Add(DBFactory.GetParameter(providerType, "@DBPath", dbPath));
                insert.Parameters.Add(DBFactory.GetParameter(providerType, "@Password", password));
                insert.Parameters.Add(DBFactory.GetParameter(providerType, "@PasswordAccessKey", passwordAccessKey));
                insert.ExecuteNonQuery();
            }
        }
    }

    /// <summary>Bytes that are read as text (UTF-8) or set from it.</summary>
    public class Data
    {
        public Data(byte[] bytes) { Bytes = bytes; }
        public Data(string text) : this(Encoding.UTF8.GetBytes(text)) { }

        public byte[] Bytes { get; private set; }
        /// <summary>
        /// Decoded again on each read; bytes that are not valid UTF-8 become replacement
        /// characters.
        /// </summary>
        public string Text { get { return Encoding.UTF8.GetString(Bytes); } }
    }

    /// <summary>Symmetric decryption of Data with a key (padded or cut to the algorithm's key size).</summary>
    public class Symmetric
    {
        public enum Provider { Rijndael }

        /// <summary>
        /// When true the IV is all zeros; otherwise it is the first block-size bytes of the fitted
        /// key.
        /// </summary>
        private readonly bool m_bUseDefaultInitializationVector;

        public Symmetric(Provider provider, bool useDefaultInitializationVector)
        {
            m_bUseDefaultInitializationVector = useDefaultInitializationVector;
        }

        public Data Key { get; set; }

        public Data Decrypt(Data encrypted)
        {
            using (RijndaelManaged algorithm = new RijndaelManaged())
            {
                // RijndaelManaged defaults to a 256-bit key and 128-bit block: a 10-byte key is
                // padded with 22 zero bytes, a 40-byte key is cut to 32, and the IV takes 16
                // bytes.
                byte[] key = new byte[algorithm.KeySize / 8];
                Array.Copy(Key.Bytes, key, Math.Min(key.Length, Key.Bytes.Length));
                byte[] iv = new byte[algorithm.BlockSize / 8];
                if (!m_bUseDefaultInitializationVector)
                    Array.Copy(key, iv, iv.Length);
                using (ICryptoTransform decryptor = algorithm.CreateDecryptor(key, iv))
                    return new Data(decryptor.TransformFinalBlock(encrypted.Bytes, 0, encrypted.Bytes.Length));
            }
        }
    }
}
