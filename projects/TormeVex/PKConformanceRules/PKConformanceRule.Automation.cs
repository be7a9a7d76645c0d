namespace TormeVex.PKConformanceRules
{
    /// <summary>The rule's run class, which PKConformanceRulesStatic.CreateRunConformanceRule creates (PKTestAutomation, the conformance rules library, the editor).</summary>
    public partial class PKConformanceRule
    {
        public string Assembly { get; set; }
        public string Class { get; set; }
    }
}
