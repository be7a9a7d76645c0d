using System;
using System.Collections;
using System.Windows.Forms;
using System.Xml.Schema;
using ZALDETIA.Autoloader.Shared;
using Microsoft.Win32;

namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib
    {
        /// <summary>
        /// Creates the autoloader updater manifest on the Autoloader Hotplate
        /// </summary>
        /// <param name="remoteBraberenManifest">XML String of Remote Manifest retrieved from BrabeRen</param>
        /// <param name="alChanges">List of what tables the autoloader has to update</param>
        /// <param name="cacheValidationErrors">a collection of server-side cache validation results</param>
        public string CreateAutolaoderManifest(string remoteBraberenManifest, ArrayList alChanges, bool skipAutoloaderUpdater, bool skipPKUpdate, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors, ref AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords)
        {
            // Locals that receive the full operation's status, detail text and failed sections;
            // this overload discards them once the call returns, so callers cannot learn whether
            // the update ran or which section failed.
            bool updated = false;
            string details = string.Empty;
            AutoloaderSectionsThatCanFail sectionsThatFailedDuringUpdate = AutoloaderSectionsThatCanFail.None;

            // Passes null for the extra parameter the full overload takes; the two record lists
            // are passed by ref, so the full operation can replace the caller's lists.
            return CreateAutoloaderManifest(remoteBraberenManifest, alChanges, skipAutoloaderUpdater, skipPKUpdate, null, ref updated, ref details, ref sectionsThatFailedDuringUpdate, ref cacheValidationErrors, ref obtainBraberenPasswordRecords);
        }
    }
}
