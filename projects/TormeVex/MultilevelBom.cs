using System;

namespace TormeVex
{
    /// <summary>
    /// One assembly of a multi-level bill of materials: its child assemblies are the list's items,
    /// its own parts are in Parts, and Value is how many of it its parent uses.
    /// </summary>
    [Serializable]
    public partial class MultilevelBom : ZALDETIAArrayList
    {
        public MultilevelBom()
        {
            Parts = new MultilevelBomPartList();
            Value = 1;
        }

        /// <summary>An assembly of that name, used that many times by its parent (once unless told).</summary>
        public MultilevelBom(string Name, double Value = 1) : this()
        {
            this.Name = Name;
            this.Value = Value;
        }

        public string Name { get; set; }

        public double Value { get; set; }

        /// <summary>The ID of what the bill is for; a window bill holds the window's Guid as text.</summary>
        public string ReferenceID { get; set; }

        public BomAssemblyTypes BomAssemblyType { get; set; }

        public MultilevelBomPartList Parts { get; set; }

        // What the assembly is, and how it is made, stored and scheduled.
        public string Description { get; set; }
        public string PartNumber { get; set; }
        public string Group { get; set; }
        public string Machine { get; set; }
        public string RouteCode { get; set; }
        public string WarehouseLocation { get; set; }
        public string LotNumber { get; set; }
        public string LotNumber2 { get; set; }
        public string ScriptHistory { get; set; }
        public int DrawingReferenceID { get; set; }
        public bool Exist { get; set; }
        public bool NewLot { get; set; }
        public bool Rush { get; set; }
        public bool SpecialOrder { get; set; }

        /// <summary>The assembly's instructions (name and value).</summary>
        public MultilevelBomInstructionList Instructions { get; set; } = new MultilevelBomInstructionList();

        /// <summary>The workstations (Scheduling.Workstation) the assembly is routed through, in order.</summary>
        public System.Collections.ArrayList Routing { get; set; } = new System.Collections.ArrayList();

        /// <summary>The child assembly of that name; null when there is none.</summary>
        public MultilevelBom this[string Name]
        {
            get { return Named(this, Name); }
        }

        /// <summary>The assembly of that name among the items; null when there is none.</summary>
        internal static MultilevelBom Named(System.Collections.IEnumerable items, string Name)
        {
            foreach (object item in items)
            {
                MultilevelBom assembly = item as MultilevelBom;
                if (assembly != null && assembly.Name == Name)
                    return assembly;
            }
            return null;
        }

        /// <summary>Adds an instruction of that name and value to the assembly.</summary>
        public void AddMultiLevelInstruction(string Name, object Value)
        {
            Instructions.Add(new MultilevelBomInstruction(Name, Value));
        }
    }
}
