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

        public string Name { get; set; }

        public object Value { get; set; }
    }
}
