using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A window set's name and IDs, as a list of window sets shows it.</summary>
    public class WindowSetInfo
    {

        public int WindowSetID { get; set; }

        public string WindowSetName { get; set; }
    }
}
