namespace TormeVex.PKConformanceRules
{
    public partial class PKConformanceRule
    {
        /// <summary>The window group a copy of the rule was run on.</summary>
        public System.Guid WindowGroupID { get; set; }

        /// <summary>A copy of the rule that a run's results can be written to.</summary>
        public PKConformanceRule Clone()
        {
            return (PKConformanceRule)MemberwiseClone();
        }
    }
}
