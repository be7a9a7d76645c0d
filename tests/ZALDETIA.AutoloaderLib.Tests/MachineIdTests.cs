/*
 * Checks that GetMID keeps returning the same machine ID while a file named after it with a
 * .donotcopy extension is in the library's folder. Once that file is deleted, GetMID makes a new
 * ID. The MachineID table starts empty, so the first call has to create both the ID and its file.
 */
using System;
using System.Data.SQLite;
using System.IO;
using Xunit;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class MachineIdTests : IDisposable
    {
        private readonly string m_sRoot = Path.Combine(Path.GetTempPath(), "machineid_" + Guid.NewGuid().ToString("N"));

        public MachineIdTests()
        {
            Directory.CreateDirectory(m_sRoot);
        }

        public void Dispose()
        {
            Directory.Delete(m_sRoot, true);
        }

        [Fact]
        public void GetMID_KeepsTheIdWhileItsCheckFileIsThere_AndReplacesItWhenTheFileIsGone()
        {
            // A local database (SQL Server Compact, here in SQLite's format) with an empty MachineID table.
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + Path.Combine(m_sRoot, "Braberen.sdf")))
            {
                connection.Open();
                // The table is created before the library is constructed. The using block closes
                // the connection before GetMID runs.
                new SQLiteCommand("CREATE TABLE MachineID (MachineID uniqueidentifier NOT NULL PRIMARY KEY, HasMachineCheckFile int)", connection).ExecuteNonQuery();
            }
            AutoloaderLib lib = new AutoloaderLib(m_sRoot);

            Guid first = lib.GetMID();
            Assert.Equal(first, lib.GetMID());
            // The check file's name is the GUID's default string form plus .donotcopy.
            File.Delete(Path.Combine(m_sRoot, first + ".donotcopy"));
            Guid replaced = lib.GetMID();

            Assert.NotEqual(first, replaced);
            Assert.Equal(replaced, lib.GetMID());
            // Only one .donotcopy file may remain, and it must be the new ID's.
            Assert.Equal(replaced + ".donotcopy", Path.GetFileName(Assert.Single(Directory.GetFiles(m_sRoot, "*.donotcopy"))));
        }
    }
}
