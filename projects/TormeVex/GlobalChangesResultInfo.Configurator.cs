namespace TormeVex
{
    /// <summary>What became of one global change on a line: the change, its value, the result and its message.</summary>
    public class GlobalChangesResultInfo
    {
        public string Name { get; set; }
        public string ReplacementValue { get; set; }
        public GlobalChangeResult ResultCode { get; set; }
        public string Message { get; set; }
        public string ReplacementAnswerValue { get; set; }
        public bool TreatAsPreference { get; set; }
    }
}
