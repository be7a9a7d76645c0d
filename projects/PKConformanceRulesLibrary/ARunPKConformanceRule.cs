namespace WeltaRia
{
    /// <summary>
    /// A conformance rule that runs against the whole PK database of an environment, or against one
    /// window group.
    /// </summary>
    public abstract class ARunPKConformanceRule
    {
        public abstract TormeVex.PKConformanceRules.PKEnvironment Environment { get; set; }

        public abstract TormeVex.PKConformanceRules.PKConformanceRule ConformanceRule { get; set; }

        public abstract bool Conforms(out string message, out int failedRecordCount);

        public abstract bool Conforms(AWindowGroup windowGroup, out string message, out int failedRecordCount);

        /// <summary>A rule that takes no parameters has none to refuse.</summary>
        public virtual bool ValidateParameters(out string message)
        {
            message = string.Empty;
            return true;
        }
    }
}
