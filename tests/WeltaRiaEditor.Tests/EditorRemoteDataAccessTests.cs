using System.Data.Common;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class EditorRemoteDataAccessTests
    {
        [Fact]
        public void TheDataAccessReadsTheUpgraderInfoAtOnceAndFailsWhenTheDatabaseServerIsUnreachable()
        {
            // The PK Plus connection points at this machine, on a port no server listens on.
            const string unreachable = "Server=127.0.0.1,1;Database=PKPlus;User ID=editor;Password=editor;Connect Timeout=2";

            Assert.ThrowsAny<DbException>(() => new EditorRemoteDataAccess(unreachable, unreachable, "", "", new SourceCodeHelper()));
        }
    }
}
