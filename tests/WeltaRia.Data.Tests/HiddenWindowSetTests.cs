/*
 * Checks that a window set hidden by the client's product filters is refused with a fixed message.
 * The test builds a SQLite database with window set 7, an empty ConfiguratorSettings table, and
 * one product filter linked to set 7. It then opens LocalDataAccess over it and asks for the set
 * with filtering on. Each test uses its own folder, and Dispose clears the SQLite pools before
 * deleting it.
 */
using System;
using System.Collections;
using System.Data.SQLite;
using System.IO;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using WeltaRia;
using WeltaRia.Data;
using Xunit;

public class HiddenWindowSetTests : IDisposable
{
    private readonly string m_sDir = Path.Combine(Path.GetTempPath(), "WeltaRiaDataTests", Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        SQLiteConnection.ClearAllPools();
        try { Directory.Delete(m_sDir, true); } catch (IOException) { }
    }

    [Fact]
    public void AWindowSetTheClientsProductFiltersHideIsRefusedWithTheHiddenWindowSetMessage()
    {
        Directory.CreateDirectory(m_sDir);
        string database = Path.Combine(m_sDir, "paradigmplus.db3");
        using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + database))
        {
            connection.Open();
            // Filter 1 has no client grouping, security setting or context and direction 0, and
            // its one link row ties it to window set 7. That is the only filter, so set 7 is the
            // one hidden.
            foreach (string sql in new[] {
                "CREATE TABLE DBSchema (SchemaVersion int)",
                "INSERT INTO DBSchema VALUES (@Version)",
                "CREATE TABLE windowsets (windowsetid int, Moniker text, DISPNAME text, NAME text)",
                "INSERT INTO windowsets VALUES (7, 'WS7', 'Double Hung', 'DH')",
                "CREATE TABLE ConfiguratorSettings (Name text, Value text)",
                "CREATE TABLE ProductFilters (ID int, PKClientGroupingID int, SecuritySettingName text, ConfiguratorContext int, FilterDirection int)",
                "INSERT INTO ProductFilters VALUES (1, NULL, NULL, NULL, 0)",
                "CREATE TABLE ProductFiltersToWindowSets (ProductFilterID int, WindowSetID int)",
                "INSERT INTO ProductFiltersToWindowSets VALUES (1, 7)" })
            {
                using (SQLiteCommand command = new SQLiteCommand(sql, connection))
                {
                    // The @Version value is bound on every statement, though only the second
                    // INSERT names it.
                    command.Parameters.AddWithValue("@Version", (int)DBSchemaVersions.Version_4_1_4);
                    command.ExecuteNonQuery();
                }
            }
        }
        using (LocalDataAccess data = new LocalDataAccess())
        {
            data.WorkingPath = m_sDir;
            // A ClientInfo is given here, while no SDF database is passed.
            data.Initialize(database, null, null, string.Empty, null, null, new ClientInfo(), new ParadigmPerformanceList(),
                PKDataMethods.PKDLLDataMethod, new ParadigmPlusAppConfig(string.Empty, m_sDir), 5, new Hashtable(), DateTime.Today, DateTime.Today, false,
                null, new BrandList(), 1, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null, null,
                null, null, null, null, DateTime.Today, null, string.Empty, new CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown);

            // With true as the second argument the product filters are applied, and filter 1 hides
            // set 7, so the call throws instead of returning the set.
            FilteredWindowsetException refused = Assert.Throws<FilteredWindowsetException>(() => data.GetWindowSet(7, true));
            // The message text is compared exactly.
            Assert.Equal("You do not have pricing authority over any window set in the Master Price List.", refused.Message);
        }
    }
}
