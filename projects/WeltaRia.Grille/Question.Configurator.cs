namespace WeltaRia
{
    public partial class Question
    {
        /// <summary>Whether a series change carries the question's answer over to the new unit.</summary>
        public bool SyncOnSeriesChange { get; set; }
    }
}
