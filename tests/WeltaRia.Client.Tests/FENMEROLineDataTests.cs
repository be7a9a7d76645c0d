using System.Linq;
using Xunit;

namespace WeltaRia.Client.Tests
{
    /// <summary>
    /// The line data WeltaRia.PKTestHarness's "my build" window hands the configurator as text
    /// (NewLineItemMasterFromNameValuePairs): read back, it keeps the line's pairs, each unit's
    /// pairs, the units mulled to it and where they mull.
    /// </summary>
    public class FENMEROLineDataTests
    {
        [Fact]
        public void SerializationKeepsTheLinesPairsUnitsSubUnitsAndMullLocations()
        {
            var line = new FENMEROLineData();
            line.NameValues.Add("Room", "Kitchen");
            var unit = new FENMEROUnit { Id = "1" };
            unit.NameValues.Add(FENMEROLineData.WindowsetIDName, "12");
            var sub = new FENMEROUnit { Id = "2" };
            sub.NameValues.Add("Color", "White");
            unit.Units.Add(sub);
            var mull = new FENMEROMullLocation { TargetMullLocation = FENMEROMullingLocation.Right };
            mull.TargetMullIDs.AddRange(new[] { "2", "3" });
            unit.MullLocations.Add(mull);
            line.Units.Add(unit);

            var read = new FENMEROLineData();
            read.LoadSerialization(line.GetSerialization());

            Assert.Equal("Kitchen", read.NameValues["Room"]);
            FENMEROUnit readUnit = read.Units.Single();
            Assert.Equal("12", readUnit.NameValues[FENMEROLineData.WindowsetIDName]);
            FENMEROBaseUnit readSub = readUnit.Units.Single();
            Assert.Equal("2", readSub.Id);
            Assert.Equal("White", readSub.NameValues["Color"]);
            FENMEROMullLocation readMull = readUnit.MullLocations.Single();
            Assert.Equal(FENMEROMullingLocation.Right, readMull.TargetMullLocation);
            Assert.Equal(new[] { "2", "3" }, readMull.TargetMullIDs);
        }
    }
}
