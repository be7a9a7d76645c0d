namespace WeltaRia
{
    public partial class GlobalChangesSeriesParameters
    {
        /// <summary>Why the groups are synchronized (the business logic's SynchronizationContext, as a number).</summary>
        public int SynchronizationContextInt { get; set; }
    }
}
