using System.Collections;
using System.Collections.Generic;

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
