using System.Collections.Generic;

namespace BaseCampCommon
{
    /// <summary>What FENMEROProcess.Launch starts: which program, in which folder, as which user, with which further arguments.</summary>
    public class FENMEROLaunchProcessParams
    {
        public FENMEROProcess.Application TargetApp = FENMEROProcess.Application.Braberen;
        public string LocationOfExecutable = string.Empty;
        public string UserName = string.Empty;
        public string Password = string.Empty;
        public List<string> AdditionalParamaters = new List<string>();
        public bool IncludeProcessInResults = false;
    }
}
