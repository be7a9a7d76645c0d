using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemHistory
    {
        public string History { get; set; }

        public bool Canceled { get; set; }
        public Guid LineItemID { get; set; }
        public int LineNumber { get; set; }

    }
}
