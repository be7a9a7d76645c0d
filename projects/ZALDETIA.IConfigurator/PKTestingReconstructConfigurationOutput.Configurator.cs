using System.Collections.Generic;

namespace WeltaRia
{
    public partial class PKTestingReconstructConfigurationOutput
    {
        /// <summary>The failures of the reconstruction, and how long its steps took.</summary>
        public List<PKTestingReconstructError> Errors { get; } = new List<PKTestingReconstructError>();
        public PKTestingReconstructPerformanceMetrics PerformanceMetrics { get; } = new PKTestingReconstructPerformanceMetrics();
    }

    /// <summary>The times, in milliseconds, of a reconstruction's steps.</summary>
    public class PKTestingReconstructPerformanceMetrics
    {
        public double AcceptConfigurationTime { get; set; }
    }
}
