// Stand-in for the quoting program's list of a group's windowsets (not rebuilt).
using System.Collections.Generic;

namespace WeltaRia
{
    public class WindowsetList : List<AWindowset>
    {
        /// <summary>The windowsets themselves, as a window group's code reads them.</summary>
        public WindowsetList Windowsets
        {
            get { return this; }
        }
    }
}
