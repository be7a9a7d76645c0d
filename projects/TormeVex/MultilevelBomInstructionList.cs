using System;

namespace TormeVex
{
    /// <summary>The instructions of a part.</summary>
    [Serializable]
    public class MultilevelBomInstructionList : ZALDETIAArrayList
    {
        /// <summary>The instruction of that name; Nothing when there is none.</summary>
        public MultilevelBomInstruction this[string Name]
        {
            get { return ItemByID(Name); }
        }

        public MultilevelBomInstruction ItemByID(string Name)
        {
            foreach (object item in this)
            {
                MultilevelBomInstruction instruction = item as MultilevelBomInstruction;
                if (instruction != null && instruction.Name == Name)
                    return instruction;
            }
            return null;
        }
    }
}
