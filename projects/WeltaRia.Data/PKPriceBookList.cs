using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>The price books of a brand.</summary>
    public class PKPriceBookList : List<PKPriceBook>
    {
    }
}
