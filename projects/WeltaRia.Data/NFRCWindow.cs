using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>A unit as the NFRC lookup sees it.</summary>
    public class NFRCWindow
    {

        public int SeriesID { get; set; }

        public int ProductTypeID { get; set; }

        public int ShapeID { get; set; }

        public int BaseProductTypeID { get; set; }

        public int ProductConfigurationID { get; set; }
    }
}
