namespace TormeVex
{
    /// <summary>One step of a bill of materials' history: the rule that set a value, where, and to what.</summary>
    public class BomHistoryEntry
    {
        public int RuleID { get; set; }
        public string Value { get; set; }
        public string Source { get; set; }
        public string Assembly { get; set; }
        public string Instruction { get; set; }
        public string Part { get; set; }
        public string RoutingCode { get; set; }
        public string Action { get; set; }
    }
}
