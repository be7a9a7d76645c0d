// Stand-in for the quoting program's list of dimensions (not rebuilt).
using System.Collections.Generic;

namespace WeltaRia
{
    public class DimensionList : List<Dimension>
    {
        /// <summary>The dimension with this back-end name, or null.</summary>
        public Dimension this[string BackendName]
        {
            get { return Find(dimension => dimension.BackendName == BackendName); }
        }
    }
}
