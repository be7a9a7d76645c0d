using System.Collections.Generic;
using System.Globalization;

namespace TormeVex.PKConformanceRules
{
    /// <summary>The regex rules read a parameter by name as text (DevelopmentType).</summary>
    public static class ParameterValues
    {
        public static bool TryGetValue(this Dictionary<string, decimal> parameters, string name, out string value)
        {
            decimal number;
            bool found = parameters.TryGetValue(name, out number);
            value = found ? number.ToString(CultureInfo.InvariantCulture) : null;
            return found;
        }
    }
}
