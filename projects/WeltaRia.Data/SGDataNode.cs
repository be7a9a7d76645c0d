using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>A node of the stained-glass entries.</summary>
    public class SGDataNode
    {

        public System.Drawing.Bitmap Picture { get; set; }

        public string Name { get; set; }
    }
}
