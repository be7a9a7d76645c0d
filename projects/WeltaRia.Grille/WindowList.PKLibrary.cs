using System.Collections.Generic;
using System.Linq;

namespace WeltaRia
{
    public partial class WindowList
    {
        /// <summary>The windows as the mulled items they are, as the PK library's pricing walks a mull's sides.</summary>
        public static explicit operator List<IMulled>(WindowList windows)
        {
            return windows.Cast<IMulled>().ToList();
        }
    }
}
