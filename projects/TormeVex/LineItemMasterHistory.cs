using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemMasterHistory
    {
        public string History { get; set; }

        public int LineNumberForDisplay { get; set; }

        public bool AllLinesCanceled { get; set; }

    }
}
