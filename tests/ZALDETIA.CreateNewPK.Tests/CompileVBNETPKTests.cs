/*
 * Checks that building CompileVBNETPK with a connection string to an unused local port throws a
 * DbException from its constructor.
 */
using System;
using System.Data.Common;
using System.IO;
using TormeVex;
using WeltaRiaEditor;
using WeltaRiaEditor.Data;
using Xunit;

namespace ZALDETIA.CreateNewPK.Tests
{
    public class CompileVBNETPKTests
    {
        [Fact]
        public void APKCompileIsRefusedWhenItsPKDatabaseCannotBeReached()
        {
            const string unreachable = "Server=127.0.0.1,1;Database=PKPlus;User ID=editor;Password=editor;Connect Timeout=2";
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            // The options ask for version 1020's source code from the database, for one PKLibrary
            // item; the folder is never created.
            var options = new CompilePKOptions { PKVersion = 1020, SourceCodeLocation = SourceCodeLocation.FromDB, SourceCodeInfoItems = new SourceCodeInfoList { new SourceCodeInfo(12, PKDLLTypes.PKLibrary, "PK12", folder) } };

            // ThrowsAny accepts any type derived from DbException, such as SqlException.
            Assert.ThrowsAny<DbException>(() => new CompileVBNETPK(unreachable, options, folder, unreachable, folder, folder, true));
        }
    }
}
