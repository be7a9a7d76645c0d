using System;

namespace TormeVex
{
    /// <summary>
    /// One assembly of a multi-level bill of materials: its child assemblies are the list's items,
    /// its own parts are in Parts, and Value is how many of it its parent uses.
    /// </summary>
    [Serializable]
    public class MultilevelBom : ZALDETIAArrayList
    {
        public MultilevelBom()
        {
            Parts = new MultilevelBomPartList();
            Value = 1;
        }

        public string Name { get; set; }

        public double Value { get; set; }

        /// <summary>The ID of what the bill is for; a window bill holds the window's Guid as text.</summary>
        public string ReferenceID { get; set; }

        public BomAssemblyTypes BomAssemblyType { get; set; }

        public MultilevelBomPartList Parts { get; set; }
    }
}
