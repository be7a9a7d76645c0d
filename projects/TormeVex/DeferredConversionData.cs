namespace TormeVex
{
    /// <summary>A data conversion run later, and whether it has completed.</summary>
    public class DeferredConversionData
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public bool Completed { get; set; }
    }
}
