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
            get
            {
                foreach (object item in this)
                {
                    MultilevelBom assembly = item as MultilevelBom;
                    if (assembly != null && assembly.Name == Name)
                        return assembly;
                }
                return null;
            }
        }
    }
}
