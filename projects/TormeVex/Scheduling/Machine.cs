using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>
    /// A machine a schedule writes its output file for: the plug-in that writes it (Assembly and
    /// Class), the output folders, file names and extensions, the machine groups it is in, and whether a
    /// release offers it checked.
    /// </summary>
    public class Machine
    {
        public Machine()
        {
            GroupIDs = new List<int>();
        }

        public int MachineID { get; set; }
        public string MachineName { get; set; } = string.Empty;
        public string Assembly { get; set; } = string.Empty;
        public string Class { get; set; } = string.Empty;
        public string FilePath { get; set; } = string.Empty;
        public string FilePath2 { get; set; } = string.Empty;
        public string FileName1 { get; set; } = string.Empty;
        public string FileName2 { get; set; } = string.Empty;
        public string FileExt1 { get; set; } = string.Empty;
        public string FileExt2 { get; set; } = string.Empty;
        public string OverrideExt1 { get; set; } = string.Empty;
        public string OverrideExt2 { get; set; } = string.Empty;
        public bool UseViewDataSourceOnly { get; set; }
        public bool ReleaseDefault { get; set; }
        public List<int> GroupIDs { get; set; }
    }
}
