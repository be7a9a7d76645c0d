/*
 * Checks that NFRC ratings column headers become stored column names through the default
 * transformation list. It also covers a header that the later rules leave as it is once a stop
 * rule has named it.
 */
using System.Collections.Generic;
using WeltaRiaEditor;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class ColumnNameTransformationTests
    {
        private static readonly List<ColumnNameTransformation> Defaults = ColumnNameTransformation.GetDefaultNFRCRatingsColumnNameTransformations();

        [Fact]
        public void NFRCRatingsColumnsAreNamedThroughTheDefaultTransformations()
        {
            // For example, "Gap Fill % 1" becomes "GapFillPct1", and "Door_Decription" becomes
            // "DoorDescription".
            Assert.Equal("GapFillPct1", ColumnNameTransformation.TransformColumnName("Gap Fill % 1", Defaults));
            Assert.Equal("GapFillPct", ColumnNameTransformation.TransformColumnName("Fill %", Defaults));
            Assert.Equal("EmissivitySurface2", ColumnNameTransformation.TransformColumnName("Emissivity 2", Defaults));
            Assert.Equal("DoorDescription", ColumnNameTransformation.TransformColumnName("Door_Decription", Defaults));
        }

        [Fact]
        public void AStopRuleKeepsTheNameFromTheLaterRules()
        {
            // The surface word appears once: "Emissivity Surface 3" comes out as
            // "EmissivitySurface3" and does not get the word added again, as "Emissivity 2" does.
            Assert.Equal("EmissivitySurface3", ColumnNameTransformation.TransformColumnName("Emissivity Surface 3", Defaults));
        }
    }
}
