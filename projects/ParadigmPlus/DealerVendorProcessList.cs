using System.Collections.Generic;
using System.Diagnostics;

namespace WeltaRia.ClientApplication
{
    /// <summary>
    /// The dealer's vendor systems the client started for a quote (the application object's
    /// VendorProcessList); Form1 stops them when it is done with the quote. Nothing names the
    /// vendor systems' programs, so StartNeededVendors starts none.
    /// </summary>
    public class DealerVendorProcessList : List<Process>
    {
        /// <summary>The quote's dealer vendors' systems would be started here (none is known: see above).</summary>
        public void StartNeededVendors(TormeVex.Quotation.clsQuotation Quote, bool GetUpdates, bool NetworkIsAvailable)
        {
        }

        /// <summary>The started vendors' security settings: none are started, so an empty security.</summary>
        public string GetVendorSecurity(ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration AppConfig)
        {
            return "<ZALDETIASecurity />";
        }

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
