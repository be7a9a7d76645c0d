namespace TormeVex.PKConformanceRules
{
    /// <summary>The rule's run class, which PKConformanceRulesStatic.CreateRunConformanceRule creates (045, 172, 239).</summary>
    public partial class PKConformanceRule
    {
        public string Assembly { get; set; }
        public string Class { get; set; }
    }
}
