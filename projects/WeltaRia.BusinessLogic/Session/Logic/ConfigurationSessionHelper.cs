using TormeVex.Quotation;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The configuration session's shared steps: starting, numbering and finishing its lines.</summary>
    public static class ConfigurationSessionHelper
    {
        /// <summary>
        /// The number of the line that follows the session's last finished line: its number plus the
        /// quote's line number step (a copy's clone numbers its own sub lines from it).
        /// </summary>
        public static int GetBaseNumberForNewLine(ConfigurationSessionParameters configInfo)
        {
            var lines = configInfo.OutputLineItemMasters;
            return lines[lines.Count - 1].Number + clsQuotation.LineNumberSeed;
        }
    }
}
