using System.Collections;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// A list of windows: the windows of a window set or a rule, a window's sub-units. The rules
    /// read it as the ArrayList it is, and index it as windows (or take them as a sequence of windows).
    /// </summary>
    public partial class WindowList : ModelArrayList<AWindow>
    {
        public WindowList()
        {
        }

        /// <summary>An empty list with room for the count given (the generated rules' empty unit lists).</summary>
        public WindowList(int Capacity)
        {
            this.Capacity = Capacity;
        }

        public WindowList(IEnumerable<AWindow> Windows)
        {
            foreach (AWindow window in Windows)
                Add(window);
        }
    }
}
