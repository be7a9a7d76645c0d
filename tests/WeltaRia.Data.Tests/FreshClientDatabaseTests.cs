/*
 * Checks that a LocalDataAccess over a fresh client database reports no lead time and no
 * transformation releases, rather than failing on tables it lacks. The SQLite database holds only
 * a schema version row, and a blank SDF database is copied beside it from the test output folder.
 * Cleanup swallows IOException, so a file still held open does not fail the test.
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

/// <summary>The brand data access over a fresh client database: the Autoloader's blank Braberen database, copied.</summary>
public class FreshClientDatabaseTests : IDisposable
{
    private readonly string m_sDir = Path.Combine(Path.GetTempPath(), "WeltaRiaDataTests", Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        SQLiteConnection.ClearAllPools();
        try { Directory.Delete(m_sDir, true); } catch (IOException) { }
    }

    [Fact]
    public void TheLeadTimeCodesAndTransformationReleasesOfAFreshClientDatabaseAreNoneNotAMissingTable()
    {
        Directory.CreateDirectory(m_sDir);
        string database = Path.Combine(m_sDir, "paradigmplus.db3"), braberen = Path.Combine(m_sDir, "Braberen.sdf");
        using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + database))
        {
            connection.Open();
            // Only DBSchema exists, at version 4; the lead time and transformation tables are
            // absent.
            new SQLiteCommand("CREATE TABLE DBSchema (SchemaVersion int); INSERT INTO DBSchema VALUES (4)", connection).ExecuteNonQuery();
        }
        // File.Copy throws if the blank database is not in the test output directory, so it must
        // be deployed with the tests.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlankBraberen.sdf"), braberen);
        using (LocalDataAccess data = new LocalDataAccess())
        {
            data.WorkingPath = m_sDir;
            // Initialize takes the SQLite path first and the copied SDF path third; most other
            // arguments are nulls or empty defaults.
            data.Initialize(database, null, braberen, string.Empty, null, null, null, new ParadigmPerformanceList(),
                PKDataMethods.PKDLLDataMethod, new ParadigmPlusAppConfig(string.Empty, m_sDir), 5, new Hashtable(), DateTime.Today, DateTime.Today, false,
                null, new BrandList(), 1, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null, null,
                null, null, null, null, DateTime.Today, null, string.Empty, new CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown);

            // A screen's lead time (the PK's GetScreenLeadtimeValue) and the PK update's transformation releases (WeltaRia.Client).
            Assert.Equal(0, data.GetLeadTimeCodeValue("Forgent - Fentech"));
            // The transformation reader is given the SDF path and must return an empty collection;
            // the lead time above must be 0.
            Assert.Empty(data.GetTransformationPKInfo(braberen));
        }
    }
}
