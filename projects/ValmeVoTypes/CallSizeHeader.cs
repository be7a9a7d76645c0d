namespace ValmeVoTypes
{
    /// <summary>A call width or height of the call size grid, by its position.</summary>
    public class CallSizeHeader
    {
        public string Name { get; set; }
        public int Index { get; set; }
    }
}
