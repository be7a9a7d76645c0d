namespace WeltaRia
{
    public static class AssessmentModesExtensions
    {
        /// <summary>Whether the session runs as an assessment at all.</summary>
        public static bool IsTrue(this AssessmentModes mode)
        {
            return mode == AssessmentModes.On || mode == AssessmentModes.Regular || mode == AssessmentModes.Purchase;
        }
    }
}
