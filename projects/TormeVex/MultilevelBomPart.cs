using System;

namespace TormeVex
{
    /// <summary>A part of an assembly: its code (ID), quantity (Value), where it is stocked and its instructions.</summary>
    [Serializable]
    public partial class MultilevelBomPart : IComparable
    {
        /// <summary>An assembly's parts sort by their code.</summary>
        public int CompareTo(object obj)
        {
            return string.Compare(ID, ((MultilevelBomPart)obj).ID);
        }

        public MultilevelBomPart()
        {
            Instructions = new MultilevelBomInstructionList();
        }

        /// <summary>A part of that code, used that many times.</summary>
        public MultilevelBomPart(string ID, double Value = 1) : this()
        {
            this.ID = ID;
            this.Value = Value;
        }

        public string ID { get; set; }

        public double Value { get; set; }

        public string WarehouseLocation { get; set; }

        public bool SpecialOrder { get; set; }

        public MultilevelBomInstructionList Instructions { get; set; }

        // What the part is, and how it is made or bought.
        public string Description { get; set; }
        public string Machine { get; set; }
        public string WorkCenter { get; set; }
        public string LotNumber { get; set; }
        public bool NewLot { get; set; }
        public bool Purchased { get; set; }
        public bool IsReplacement { get; set; }
    }
}
