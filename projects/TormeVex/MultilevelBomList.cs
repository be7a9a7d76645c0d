using System;

namespace TormeVex
{
    /// <summary>The top-level assemblies of a bill of materials.</summary>
    [Serializable]
    public class MultilevelBomList : ZALDETIAArrayList
    {
        /// <summary>The assembly of that name; Nothing when there is none.</summary>
        public MultilevelBom this[string Name]
        {
            get { return MultilevelBom.Named(this, Name); }
        }
    }
}
