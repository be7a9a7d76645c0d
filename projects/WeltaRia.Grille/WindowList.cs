using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A list of windows: the windows a rule or filter looks at, a window's sub-units.</summary>
    public class WindowList : List<AWindow>
    {
        public WindowList()
        {
        }

        public WindowList(IEnumerable<AWindow> Windows) : base(Windows)
        {
        }
    }
}
