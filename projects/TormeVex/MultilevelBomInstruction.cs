using System;

namespace TormeVex
{
    /// <summary>A named value a part carries, e.g. ("Cut Length", 1.625).</summary>
    [Serializable]
    public class MultilevelBomInstruction : IComparable
    {
        /// <summary>Instructions sort by name, then value as text (of several "Product Sequence"s the highest sorts last).</summary>
        public int CompareTo(object obj)
        {
            MultilevelBomInstruction other = (MultilevelBomInstruction)obj;
            int result = string.Compare(Name, other.Name);
            return result != 0 ? result : string.Compare(Convert.ToString(Value), Convert.ToString(other.Value));
        }

        public MultilevelBomInstruction(string Name, object Value)
        {
            this.Name = Name;
            this.Value = Value;
        }

        /// <summary>An instruction known by its name alone (the routings and assembly instructions' work centers and parts lists); its value is empty.</summary>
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
