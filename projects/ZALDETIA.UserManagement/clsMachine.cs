/*
 * Extends the auto-loader library's machine with four more values, and gives this namespace its
 * own machine-info type and a list of machines; none of them adds logic.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.UserManagement
{
    /// <summary>The auto-loader's machine with the columns the server keeps beside it.</summary>
    public class clsMachine : ZALDETIA.AutoloaderLib.clsMachine
    {
        public byte CacheRole { get; set; }
        public DateTime AutoloaderLastStarted { get; set; }
        public string AutoloaderErrorDetail { get; set; }
        public string UpgraderVersion { get; set; }
    }

    public class clsMachineInfo : ZALDETIA.AutoloaderLib.clsMachineInfo
    {
    }

    public class clsMachineList : List<clsMachine>
    {
    }
}
