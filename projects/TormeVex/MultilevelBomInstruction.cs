using System;

namespace TormeVex
{
    /// <summary>A named value a part carries, e.g. ("Cut Length", 1.625).</summary>
    [Serializable]
    public class MultilevelBomInstruction
    {
        public MultilevelBomInstruction(string Name, object Value)
        {
            this.Name = Name;
            this.Value = Value;
        }

        /// <summary>An instruction known by its name alone (258's work centers and parts lists); its value is empty.</summary>
        public MultilevelBomInstruction(string Name) : this(Name, "")
        {
        }

        /// <summary>An instruction whose value is read as that kind (a cut length, a radius...).</summary>
        public MultilevelBomInstruction(string Name, object Value, InstructionTypes InstructionType) : this(Name, Value)
        {
            this.InstructionType = InstructionType;
        }

        public string Name { get; set; }

        public object Value { get; set; }

        public InstructionTypes InstructionType { get; set; }
    }
}
