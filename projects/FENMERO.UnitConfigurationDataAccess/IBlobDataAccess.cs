/*
 * Declares storage of unit configuration data keyed by a hash code plus check digit, with an
 * optional attribute history XML kept alongside each entry.
 */
using System;
using System.Threading.Tasks;

namespace FENMERO.UnitConfigurationDataAccess
{
    public interface IBlobDataAccess
    {
        bool Enabled { get; }

        /// <summary>
        /// checkAttributeXml widens the existence check to cover the attribute history XML as well.
        /// </summary>
        bool UnitHashExists(string hashCode, int checkDigit, bool checkAttributeXml);

        bool UnitHashAttributeXmlExists(string hashCode, int checkDigit);

        /// <summary>
        /// History data arrives as a delegate rather than bytes, last-modified and metadata updates
        /// go back through the caller's callbacks, and the caller supplies the lock object.
        /// </summary>
        void SaveUnitConfigHash(
            bool isUnitConfigurationLoaded,
            string hashCode,
            int checkSum,
            byte[] unitConfigurationNative,
            Func<byte[]> historyData,
            string oldHashCode,
            int oldCheckSum,
            Action<string, int> updateLastModifiedDateForHash,
            Action<string, int, string, int> InsertMetaDataRecord, object syncLocker);

        Task<byte[]> LoadUnitConfigHashAsync(string hashCode, int checkDigit);

        byte[] LoadUnitConfigHash(string hashCode, int checkDigit);

        byte[] LoadAttributeHistoryXml(string hashCode, int checkDigit);

        void AddUnitConfigHash(string hashCode, int checkDigit, byte[] unitConfiguration, byte[] historyData);

        void AddAttributeHistoryXmlToUnitConfigHash(
            string hashCode,
            int checkDigit,
            byte[] data);
    }
}
