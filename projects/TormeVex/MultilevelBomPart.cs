using System;

namespace TormeVex
{
    /// <summary>A part of an assembly: its code (ID), quantity (Value), where it is stocked and its instructions.</summary>
    [Serializable]
    public class MultilevelBomPart
    {
        public MultilevelBomPart()
        {
            Instructions = new MultilevelBomInstructionList();
        }

        public string ID { get; set; }

        public double Value { get; set; }

        public string WarehouseLocation { get; set; }

        public bool SpecialOrder { get; set; }

        public MultilevelBomInstructionList Instructions { get; set; }
    }
}
