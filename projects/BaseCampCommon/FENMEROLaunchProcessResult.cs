using System.Diagnostics;

namespace BaseCampCommon
{
    public class FENMEROLaunchProcessResult
    {
        /// <summary>The started process, when the parameters asked for it.</summary>
        public Process Process;
    }
}
