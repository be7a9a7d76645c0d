using System.Collections.Generic;
using System.Diagnostics;

namespace ZALDETIA.DealerVendor
{
    /// <summary>
    /// The dealer's vendor systems the client started for a quote (the application object's
    /// VendorProcessList); Form1 stops them when it is done with the quote. What starts them
    /// (StartNeededVendors) only the copy calls, under CONFIGURATOR, so the list stays empty yet.
    /// </summary>
    public class DealerVendorProcessList : List<Process>
    {
        /// <summary>Closes each started vendor system, ends it when Kill, and forgets it; WaitForExit waits for each to end.</summary>
        public void StopVendors(bool Kill, bool WaitForExit)
        {
            foreach (Process oProcess in this)
            {
                if (!oProcess.HasExited && !oProcess.CloseMainWindow() && Kill)
                    oProcess.Kill();
                if (WaitForExit)
                    oProcess.WaitForExit();
            }
            Clear();
        }
    }
}
