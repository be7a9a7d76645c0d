namespace WeltaRia
{
    public partial class FENMEROUnitImportLog
    {
        /// <summary>A log that keeps its messages only when the line data asks for logging.</summary>
        public FENMEROUnitImportLog(bool enableLogging)
        {
            EnableLogging = enableLogging;
        }
    }
}
