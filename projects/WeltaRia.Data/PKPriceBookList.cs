using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>The price books of a brand.</summary>
    public class PKPriceBookList : List<PKPriceBook>
    {
    }
}
