using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace TormeVex
{
    /// <summary>
    /// One PK DLL of a PK version: its kind and ID, the brand it belongs to (0: unbranded), its
    /// base file name (as "W12.dll", with the brand's prefix for a brand's DLL) and the file name and
    /// PK version under which it is installed.
    /// </summary>
    public class PKDLLInfoByVersion
    {
        public PKDLLTypes PKDLLType { get; set; }
        public int ID { get; set; }
        public int BrandID { get; set; }
        public string BaseDLLName { get; set; }
        public string VersionedDLLName { get; set; }
        public int DLLPKVersion { get; set; }
    }
}
