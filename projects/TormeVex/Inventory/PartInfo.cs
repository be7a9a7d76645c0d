using System;
using System.Globalization;

namespace TormeVex.Inventory
{
    /// <summary>A part of a bill of materials with its quantity scaled by the assemblies above it.</summary>
    public class PartInfo
    {
        private readonly MultilevelBomPart m_oPart;

        public PartInfo(MultilevelBom Bom, MultilevelBomPart Part, double Multiplier)
        {
            m_oPart = Part;
            Code = Part.ID;
            Value = Part.Value * Multiplier;
            WarehouseLocation = Part.WarehouseLocation;
            IsSpecialOrder = Part.SpecialOrder;
        }

        public string Code { get; set; }

        public double Value { get; set; }

        public string WarehouseLocation { get; set; }

        public bool IsSpecialOrder { get; set; }

        /// <summary>
        /// The vendor cost times the number in the part's instruction of that name, e.g. 0.10 with
        /// an instruction value of 250 gives 25. Null when the part has no such instruction or its
        /// value is not a number.
        /// </summary>
        public decimal? GetCostFromPartInstruction(string InstructionName, decimal VendorCost)
        {
            foreach (MultilevelBomInstruction instruction in m_oPart.Instructions)
            {
                if (instruction.Name == InstructionName)
                {
                    decimal pieceCost;
                    if (instruction.Value != null && decimal.TryParse(Convert.ToString(instruction.Value, CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, out pieceCost))
                    {
                        return VendorCost * pieceCost;
                    }
                    return null;
                }
            }
            return null;
        }
    }
}
