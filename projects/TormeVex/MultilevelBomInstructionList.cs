using System;

namespace TormeVex
{
    /// <summary>The instructions of a part.</summary>
    [Serializable]
    public class MultilevelBomInstructionList : ZALDETIAArrayList
    {
        /// <summary>
        /// The instruction of that name in any case; Nothing when there is none: the bills name one
        /// instruction in several cases (BillOfMaterials_Frame_Sash writes "Windows In Current Frame Summary", "Parts for Mull"
        /// and "Cut length", which BillOfMaterials, the routings and the others read as "Windows in ...", "Parts For Mull", "Cut Length").
        /// </summary>
        public MultilevelBomInstruction this[string Name]
        {
            get { return ItemByID(Name); }
        }

        public MultilevelBomInstruction ItemByID(string Name)
        {
            foreach (object item in this)
            {
                MultilevelBomInstruction instruction = item as MultilevelBomInstruction;
                if (instruction != null && string.Equals(instruction.Name, Name, StringComparison.OrdinalIgnoreCase))
                    return instruction;
            }
            return null;
        }
    }
}
