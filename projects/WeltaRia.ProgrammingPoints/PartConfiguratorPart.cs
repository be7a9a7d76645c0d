using System;
using System.Collections.Generic;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// A parts configurator part as handed to programming points: a copy of the part's fields,
    /// with ParentTreeNodes as the question/answer pairs of its place in the parts tree.
    /// </summary>
    public class PartConfiguratorPart
    {
        public int PartID { get; set; }
        public string Brand { get; set; }
        public string Catalog { get; set; }
        public string Product { get; set; }
        public string Shape { get; set; }
        public string UnitOfMeasure { get; set; }
        public float? CustomPartCost { get; set; }
        public string Description { get; set; }
        public string PartNumber { get; set; }
        public PartConfiguratorPartType PartType { get; set; }
        public float? ListPrice { get; set; }
        public TormeVex.ClientInfo ClientInfo { get; set; }
        public string PricingUnitOfMeasure { get; set; }
        public Guid? SelectedClientID { get; set; }
        public float? LineItemMasterQuantity { get; set; }
        public string DiscountName { get; set; }
        public Dictionary<string, string> ParentTreeNodes { get; set; }
        public bool AllowsCutLength { get; set; }
        public float CutLength { get; set; }
        public float ListPriceAdder { get; set; }
        public float ListPricePerUnit { get; set; }
        public TormeVex.PartUnitOfMeasureSource PricingUnitOfMeasureSource { get; set; }
        public int LeadTime { get; set; }
        public bool AllowsFractionalQuantity { get; set; }
    }
}
