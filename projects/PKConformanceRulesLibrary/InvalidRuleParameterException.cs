using System;

namespace TormeVex.PKConformanceRules
{
    /// <summary>Thrown when the parameters of a conformance rule are not valid.</summary>
    public class InvalidRuleParameterException : Exception
    {
        public InvalidRuleParameterException(string message) : base(message) { }
    }
}
