// Stand-in for the quoting program's mull window group (not rebuilt): windows mulled together
// and the wrapping class that covers them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    public partial class AMullWindowGroup : AVSAObject
    {
        public AVSAWrapping WrappingDLL { get; set; }

        public AVSACommon CommonDLL { get; set; }

        public int WrapID { get; set; }

        public Guid ID { get; set; }

        /// <summary>The units mulled together.</summary>
        public WindowList Windows { get; set; } = new WindowList();
    }
}
