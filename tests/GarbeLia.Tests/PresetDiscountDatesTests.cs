/*
 * Checks that GetEffectiveDatesForPresetDiscountIds, given a day and a list of preset IDs, returns
 * only the asked presets with a row dated on that day, keyed by ID. The test creates an empty
 * SQLite file in a temporary folder and hands its path to clsDataAccess. It then inserts four rows
 * into PresetDiscountEffectiveDates and queries through the same connection.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SQLite;
using System.IO;
using TormeVex.Brands;
using Xunit;
using ZALDETIA.LocalDataAccess;

namespace GarbeLia.Tests
{
    /// <summary>
    /// A client discount tied to a preset takes the preset's percentage dated on the effective day,
    /// read from the local database that LocalDataAccess.StandardLocalDataAccess opens.
    /// </summary>
    public class PresetDiscountDatesTests
    {
        [Fact]
        public void OnlyTheAskedPresetsDatedOnTheDayAreGiven()
        {
            string folder = Path.Combine(Path.GetTempPath(), "garbelia" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                string file = folder + "BrabeRen.db3";
                // Opening a connection once creates the empty database file before clsDataAccess
                // is given its path.
                using (SQLiteConnection create = new SQLiteConnection(DBFactory.GetConnectionString(BrandDatabaseType.SqlLite, file, null)))
                {
                    create.Open();
                }
                var access = new clsDataAccess(BrandDatabaseType.SqlLite, file, folder, Guid.NewGuid(), null, null);
                Guid endsOnTheDay = Guid.NewGuid(), expired = Guid.NewGuid(), open = Guid.NewGuid(), notAsked = Guid.NewGuid();
                DateTime day = new DateTime(2024, 1, 31);
                using (DbConnection conn = access.GetDBConnection())
                {
                    foreach (object[] row in new[] {
                        new object[] { endsOnTheDay, 12.5, new DateTime(2024, 1, 1), day },
                        new object[] { expired, 20.0, new DateTime(2023, 1, 1), new DateTime(2024, 1, 30) },
                        new object[] { open, 30.0, new DateTime(2023, 1, 1), DBNull.Value },
                        new object[] { notAsked, 40.0, new DateTime(2024, 1, 1), day } })
                    {
                        // The fifth column receives the start value a second time.
                        using (var insert = new SQLiteCommand("INSERT INTO PresetDiscountEffectiveDates VALUES (@ID, @Value, @Start, @End, @Start)", (SQLiteConnection)conn))
                        {
                            insert.Parameters.AddWithValue("@ID", row[0]);
                            insert.Parameters.AddWithValue("@Value", row[1]);
                            insert.Parameters.AddWithValue("@Start", row[2]);
                            insert.Parameters.AddWithValue("@End", row[3]);
                            insert.ExecuteNonQuery();
                        }
                    }

                    // Of the three asked, the row ending on the day is kept, the one ending the
                    // day before is not, and the open-ended one with a null end is not either. The
                    // fourth row also ends on the day but was not asked, so it is excluded too.
                    var dates = access.GetEffectiveDatesForPresetDiscountIds(day, new List<Guid> { endsOnTheDay, expired, open }, conn);

                    Assert.Equal(new[] { endsOnTheDay }, dates.Keys);
                    Assert.Equal(12.5f, dates[endsOnTheDay].Percent);
                    // An empty ID list gives an empty result.
                    Assert.Empty(access.GetEffectiveDatesForPresetDiscountIds(day, new List<Guid>(), conn));
                }
            }
            finally
            {
                // Pooled connections keep the file open, so the pools are cleared before the
                // folder is deleted.
                SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }
    }
}
