using System.Collections.Generic;
using System.Linq;

namespace WeltaRia
{
    public partial class WindowGrid
    {
        /// <summary>The units in the grid, each once, in the order they were placed.</summary>
        public List<AWindow> Windows
        {
            get { return m_Windows.Values.Distinct().ToList(); }
        }
    }
}
