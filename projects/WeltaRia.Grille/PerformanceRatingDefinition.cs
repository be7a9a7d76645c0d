using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>Where a performance rating is shown.</summary>
    [Flags]
    public enum PerformanceRatingDefinitionVisibility
    {
        None = 0,
        Glass = 1,
        IntegratedPacketSubReport = 2,
        LineItemBrochure = 4,
        PartArray = 8
    }

    /// <summary>A performance rating a window group reports: its backend name, description and where it shows.</summary>
    public class PerformanceRatingDefinition
    {
        public string BackendName { get; set; }
        public string Description { get; set; }
        public PerformanceRatingDefinitionVisibility Visibility { get; set; }
        public string DisplayName { get; set; }
        public int Order { get; set; }

        /// <summary>What is shown when the rating does not apply, and when it is not set.</summary>
        public string NotApplicableValue { get; set; }
        public string NotSetValue { get; set; }
    }

    /// <summary>The performance ratings a window group reports.</summary>
    public class PerformanceRatingDefinitionList : List<PerformanceRatingDefinition>
    {
    }
}
