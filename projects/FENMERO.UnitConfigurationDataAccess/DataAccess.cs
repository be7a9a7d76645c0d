/*
 * Wraps one SQL accessor and one blob accessor, both built in the constructor, and picks per call
 * where to read or write. Unit configuration reads always go through SQL, which is handed the blob
 * loader as a callback when blob is enabled; saves take either the blob path, with SQL methods
 * passed in as callbacks, or the SQL path; existence checks and loads fall back to SQL when blob
 * answers false or null. Overloads that take a SqlConnection pass it only to the SQL side.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Threading.Tasks;
using ZALDETIA.ApplicationConfiguration;

namespace FENMERO.UnitConfigurationDataAccess
{
    /// <summary>
    /// Routes each call to blob storage when it is enabled and falls back to SQL; blob is read
    /// first and SQL answers whenever blob has nothing.
    /// </summary>
    public class DataAccess
    {
        public DataAccess(Configuration configuration)
        {
            SqlDataAccess = new DataAccessSql(configuration.SqlConfig);
            // A null or unconfigured blob setting still builds the blob object, which then reports
            // Enabled as false.
            BlobDataAccess = new DataAccessAzureBlob(configuration.BlobConfig);
        }

        /// <summary>
        /// This constructor takes blob settings from UnitConfigurationBlobStorageConfiguration and
        /// copies location, token and key into a new BlobConfiguration.
        /// </summary>
        public DataAccess(Configuration.SqlConfiguration sqlConfiguration, UnitConfigurationBlobStorageConfiguration configuration)
        {
            SqlDataAccess = new DataAccessSql(sqlConfiguration);
            // StorageLocation reaches the provider enum by a plain numeric cast, so both enums
            // must keep matching values; a value with no match is passed on without error.
            BlobDataAccess = new DataAccessAzureBlob(new Configuration.BlobConfiguration((Configuration.BlobConfiguration.ProviderTypes)configuration.StorageLocation, configuration.UnitConfigurationLocation, configuration.UnitConfigurationToken, configuration.UnitConfigurationKey));
        }

        /// <summary>
        /// Blob is public so callers can test Enabled; SQL stays private and is reached only
        /// through these methods.
        /// </summary>
        public IBlobDataAccess BlobDataAccess { get; }
        private DataAccessSql SqlDataAccess { get; }

        public UnitConfigurationResult ObtainUnitConfiguration(Guid lineItemMasterId)
        {
            // With blob enabled the SQL read is handed the blob loader so config bytes can come
            // from blob storage.
            if (BlobDataAccess.Enabled)
            {
                return SqlDataAccess.ObtainUnitConfiguration(lineItemMasterId, BlobDataAccess.LoadUnitConfigHash);
            }
            return SqlDataAccess.ObtainUnitConfiguration(lineItemMasterId, null);
        }
        /// <summary>
        /// Same choice as the synchronous version; both branches await the SQL read.
        /// </summary>
        public async Task<UnitConfigurationResult> ObtainUnitConfigurationAsync(Guid lineItemMasterId)
        {
            if (BlobDataAccess.Enabled)
            {
                return await SqlDataAccess.ObtainUnitConfigurationAsync(lineItemMasterId, BlobDataAccess.LoadUnitConfigHash);
            }
            return await SqlDataAccess.ObtainUnitConfigurationAsync(lineItemMasterId, null);
        }

        /// <summary>
        /// Line item IDs always come from SQL, whatever the blob setting.
        /// </summary>
        public Dictionary<Guid, List<Guid>> AcquireLineItemIDsForLineItemMaster(Guid lineItemMasterId)
        {
            return SqlDataAccess.AcquireLineItemIDsForLineItemMaster(lineItemMasterId);
        }

        public void SaveUnitConfigHash(bool isUnitConfigurationLoaded,
            string hashCode,
            int checkSum, string oldHashCode, int oldCheckSum,
            byte[] unitConfigurationNative,
            Func<byte[]> historyData,
            object syncLocker)
        {
            // With blob enabled only the blob path saves; SQL is reached only through the date and
            // metadata callbacks passed in.
            if (BlobDataAccess.Enabled)
            {
                // The blob call takes the native bytes and history before the old hash and
                // checksum, unlike the SQL overload, so argument order must not be copied between
                // the two.
                BlobDataAccess.SaveUnitConfigHash(isUnitConfigurationLoaded, hashCode, checkSum, unitConfigurationNative, historyData, oldHashCode, oldCheckSum, SqlDataAccess.UpdateUnitConfigHashDate, SqlDataAccess.AddUnitConfigHash, syncLocker);
                return;
            }

            SqlDataAccess.SaveUnitConfigHash(isUnitConfigurationLoaded, hashCode, checkSum, oldHashCode, oldCheckSum, unitConfigurationNative, historyData, syncLocker);
        }

        public void SaveUnitConfigHash(bool isUnitConfigurationLoaded,
            string hashCode,
            int checkSum,
            SqlConnection conn, string oldHashCode, int oldCheckSum,
            byte[] unitConfigurationNative,
            Func<byte[]> historyData,
            object syncLocker)
        {
            // The caller's connection is used only on the SQL branch; with blob enabled it is
            // ignored.
            if (BlobDataAccess.Enabled)
            {
                BlobDataAccess.SaveUnitConfigHash(isUnitConfigurationLoaded, hashCode, checkSum, unitConfigurationNative, historyData, oldHashCode, oldCheckSum, SqlDataAccess.UpdateUnitConfigHashDate, SqlDataAccess.AddUnitConfigHash, syncLocker);
                return;
            }

            SqlDataAccess.SaveUnitConfigHash(isUnitConfigurationLoaded, hashCode, checkSum, conn, oldHashCode, oldCheckSum, unitConfigurationNative, historyData, syncLocker);
        }

        public byte[] LoadAttributeHistoryXml(Guid lineitemMasterId, string hashCode, int checkDigit)
        {
            // Blob storage is consulted only when no line item master id is given, because blob
            // keys carry just the hash and check digit.
            if (BlobDataAccess.Enabled &&
                lineitemMasterId == Guid.Empty)
            {
                var blob = BlobDataAccess.LoadAttributeHistoryXml(hashCode, checkDigit);
                // A null from blob falls through to SQL; a non-empty ID skips blob entirely, for
                // example any real line item master ID goes straight to SQL.
                if (blob != null)
                {
                    return blob;
                }
            }
            return SqlDataAccess.LoadAttributeHistoryXml(lineitemMasterId,hashCode, checkDigit);
        }

        public byte[] LoadAttributeHistoryXml(Guid lineitemMasterId, string hashCode, int checkDigit, SqlConnection conn)
        {
            if (BlobDataAccess.Enabled &&
                lineitemMasterId == Guid.Empty)
            {
                var blob = BlobDataAccess.LoadAttributeHistoryXml(hashCode, checkDigit);
                if (blob != null)
                {
                    return blob;
                }
            }
            return SqlDataAccess.LoadAttributeHistoryXml(lineitemMasterId,hashCode, checkDigit, conn);
        }

        public byte[] LoadUnitConfigHash(string hashCode, int checkDigit)
        {
            // Unlike LoadAttributeHistoryXml there is no ID gate here, so every hash is tried in
            // blob first.
            if (BlobDataAccess.Enabled)
            {
                var blob = BlobDataAccess.LoadUnitConfigHash(hashCode, checkDigit);
                if (blob != null)
                {
                    return blob;
                }
            }
            return SqlDataAccess.LoadUnitConfigHash(hashCode, checkDigit);
        }

        public bool UnitHashAttributeXmlExists(string hashCode, int checkDigit)
        {
            if (BlobDataAccess.Enabled)
            {
                // Only true from blob ends the call; false goes on to SQL, so a hit in either
                // store counts.
                if (BlobDataAccess.UnitHashAttributeXmlExists(hashCode, checkDigit))
                {
                    return true;
                }
            }
            return SqlDataAccess.UnitHashAttributeXmlExists(hashCode, checkDigit);
        }

        public bool UnitHashAttributeXmlExists(string hashCode, int checkDigit, SqlConnection pplusConn)
        {
            if (BlobDataAccess.Enabled)
            {
                if (BlobDataAccess.UnitHashAttributeXmlExists(hashCode, checkDigit))
                {
                    return true;
                }
            }

            // pplusConn is used only for the SQL check.
            return SqlDataAccess.UnitHashAttributeXmlExists(hashCode, checkDigit, pplusConn);
        }

        public bool UnitHashExists(string hashCode, int checkDigit, bool checkAttributeXml)
        {
            if (BlobDataAccess.Enabled)
            {
                // As in the overload without a connection, a blob hit returns before SQL runs.
                if (BlobDataAccess.UnitHashExists(hashCode, checkDigit, checkAttributeXml))
                {
                    return true;
                }
            }

            return SqlDataAccess.UnitHashExists(hashCode, checkDigit, checkAttributeXml);
        }

        public bool UnitHashExists(string hashCode, int checkDigit, bool checkAttributeXml, SqlConnection pplusConn, int commandTimeOut)
        {
            // fresult keeps the blob answer and stays false when blob is disabled.
            bool fresult = false;
            if (BlobDataAccess.Enabled)
            {
                fresult = BlobDataAccess.UnitHashExists(hashCode, checkDigit, checkAttributeXml);
            }

            // SQL is always queried here, even after blob reports a hit, so the SQL command runs
            // on every call.
            bool result = SqlDataAccess.UnitHashExists(hashCode, checkDigit, checkAttributeXml, pplusConn, commandTimeOut);
            // With blob true and SQL false the result is true; with both false it is false.
            return fresult || result;
        }
    }
}
