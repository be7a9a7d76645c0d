/*
 * Checks that a publish against a SQL Server address where nothing listens fails without touching
 * the existing local file. The test puts a file with known text in a temp folder and builds the
 * publisher to use that folder. It records every status message the publisher raises. It then
 * checks the return value, the first message, the final Message, FailedTableName and the file's
 * text.
 */
using System;
using System.Collections.Generic;
using System.IO;
using WeltaRia;
using Xunit;
using ZALDETIA.CreateLocalDatabase;

namespace ZALDETIA.CreateLocalDatabase.Tests
{
    /// <summary>
    /// Create Local's publish (PublishNewVersion.DoVersion) over a SQL Server that can't be
    /// reached here: it reports the server's error as its message and keeps the local database.
    /// </summary>
    public class PublishNewVersionTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so each test gets its own GUID-named folder,
        /// and Dispose deletes that folder with everything in it.
        /// </summary>
        private readonly string m_sDir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());

        public PublishNewVersionTests() { Directory.CreateDirectory(m_sDir); }

        public void Dispose() { Directory.Delete(m_sDir, true); }

        [Fact]
        public void DoVersionReportsTheSourceServersErrorAndKeepsTheLocalDatabase()
        {
            string local = Path.Combine(m_sDir, "ParadigmPlus.db3");
            // This known text lets the last assertion show that the failed publish neither
            // replaced nor emptied the file.
            File.WriteAllText(local, "previous version");
            // Port 1 on localhost with a three-second connect timeout makes the connection fail
            // fast; m_sDir is passed for both path arguments and to the config.
            var publish = new PublishNewVersion("Data Source=localhost,1;Initial Catalog=ParadigmPlus;Connect Timeout=3", m_sDir, m_sDir, true,
                new PKToolsConfig(PKToolsConfig.PKTools.CreateLocal, m_sDir), false);
            var messages = new List<string>();
            // The handler casts the sender, not the event args, so each entry is the publisher's
            // Message at the moment it was raised.
            publish.StatusMessage += (s, e) => messages.Add(((IStatusMessage)s).Message);

            // DoVersion returns false when its connection fails.
            Assert.False(publish.DoVersion(null, DataProviderType.SQLite, null));

            Assert.Equal("Begin creating local database", messages[0]);
            // Message must hold some text other than the success text; its exact wording is not
            // checked.
            Assert.NotEqual("Done creating local database", publish.Message);
            Assert.False(string.IsNullOrEmpty(publish.Message));
            // A failed connection leaves FailedTableName null.
            Assert.Null(publish.FailedTableName);
            Assert.Equal("previous version", File.ReadAllText(local));
        }
    }
}
