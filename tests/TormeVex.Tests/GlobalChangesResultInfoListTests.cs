/*
 * Saves a list of two global change results to XML, loads it into a new list, and checks that the
 * count, order, result codes, names, message and preference flag all come back. The list can be
 * enumerated directly, and it also exposes Items for indexed reads.
 */
using System.Linq;
using Xunit;

namespace TormeVex.Tests
{
    /// <summary>A global change's results, as the configurator hands them back in XML and the touch quote assessments read them one by one.</summary>
    public class GlobalChangesResultInfoListTests
    {
        [Fact]
        public void ResultsReadBackFromTheirXmlAreTheSameResultsInOrder()
        {
            var results = new GlobalChangesResultInfoList();
            results.AddGlobalChangeResult("Color", "White", GlobalChangeResult.Successful, string.Empty, "W", true);
            results.AddGlobalChangeResult("Grille", "None", GlobalChangeResult.NoConfigurationAttempted, "skipped", "N", false);

            var readBack = new GlobalChangesResultInfoList();
            readBack.LoadSerialization(results.GetSerialization());

            Assert.Equal(2, readBack.Count());
            Assert.Equal(GlobalChangeResult.Successful, readBack.First().ResultCode);
            Assert.Equal(GlobalChangeResult.NoConfigurationAttempted, readBack.Last().ResultCode);
            Assert.Equal(new[] { "Color", "Grille" }, readBack.Select(r => r.Name));
            Assert.Equal("skipped", readBack.Items[1].Message);
            Assert.True(readBack.Items[0].TreatAsPreference);
        }
    }
}
