using System;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    /// <summary>The PK version's DLL list that 272's test harness reads from the local store before it builds a configurator.</summary>
    public class PKVersionXMLTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void PKVersionXMLIsTheAutoloadersRowForTypeAndVersion()
        {
            db.Execute("CREATE TABLE PKDLLList (ID INT, ConfiguratorType INT, PKVersion INT, DLLListXML TEXT)");
            db.Execute("INSERT INTO PKDLLList (ID, ConfiguratorType, PKVersion, DLLListXML) VALUES (1, 0, 100, '<a/>'), (2, 1, 100, '<b/>'), (3, 0, 101, NULL)");
            clsDataAccess access = db.Open();

            Assert.Equal("<b/>", access.GetPKVersionXML(1, 100));
            // No XML, or no row, gives an empty list.
            Assert.Equal(string.Empty, access.GetPKVersionXML(0, 101));
            Assert.Equal(string.Empty, access.GetPKVersionXML(0, 102));
        }
    }
}
