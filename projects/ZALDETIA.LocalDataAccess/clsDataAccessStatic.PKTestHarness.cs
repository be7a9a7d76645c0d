using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using AutoloaderDBFactory = ZALDETIA.AutoloaderLib.DBFactory;
using DataProviderType = ZALDETIA.AutoloaderLib.DataProviderType;

namespace ZALDETIA.LocalDataAccess
{
    public static partial class clsDataAccessStatic
    {
        /// <summary>The translated names and descriptions of the discounts, by discount and culture (LCID); loaded by LoadDiscountTranslationData.</summary>
        public static Dictionary<Guid, Dictionary<int, KeyValuePair<string, string>>> DiscountTranslations { get; private set; } = new Dictionary<Guid, Dictionary<int, KeyValuePair<string, string>>>();

        /// <summary>
        /// The discount translations of the local database (its DiscountTranslations table, which a local copy of the
        /// server database holds), as the server data access loads them; none when the database has no such table.
        /// </summary>
        public static void LoadDiscountTranslationData(string databasePath)
        {
            var translations = new Dictionary<Guid, Dictionary<int, KeyValuePair<string, string>>>();
            DataProviderType providerType;
            using (DbConnection connection = AutoloaderDBFactory.OpenConnection(databasePath, out providerType))
            {
                if (connection.GetSchema("Tables").Rows.Cast<DataRow>().Any(table => string.Equals(table["TABLE_NAME"].ToString(), "DiscountTranslations", StringComparison.OrdinalIgnoreCase)))
                {
                    using (DbCommand command = AutoloaderDBFactory.GetCommand(providerType, "SELECT DiscountID, LCID, TranslatedName, TranslatedDescription FROM DiscountTranslations", connection))
                    using (DbDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid discountID = new Guid(reader[0].ToString());
                            Dictionary<int, KeyValuePair<string, string>> byCulture;
                            if (!translations.TryGetValue(discountID, out byCulture))
                                translations[discountID] = byCulture = new Dictionary<int, KeyValuePair<string, string>>();
                            byCulture[Convert.ToInt32(reader[1])] = new KeyValuePair<string, string>(reader.IsDBNull(2) ? string.Empty : reader.GetString(2), reader.IsDBNull(3) ? string.Empty : reader.GetString(3));
                        }
                    }
                }
            }
            DiscountTranslations = translations;
        }
    }
}
