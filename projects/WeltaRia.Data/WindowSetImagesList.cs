using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>The window sets of a tree node with their images.</summary>
    public class WindowSetImagesList : List<WindowSetImages>
    {

        public ArrayList ToArrayList()
        {
            return new ArrayList(this);
        }
    }
}
