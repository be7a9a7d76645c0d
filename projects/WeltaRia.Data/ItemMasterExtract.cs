/*
 * Holds one item master extract row as plain settable properties: float costs, volume, waste
 * factor and weight, plus group, identity and code fields, with no logic or validation.
 */
namespace WeltaRia.Data
{
    /// <summary>An item master extract row.</summary>
    public class ItemMasterExtract
    {

        public float Cost { get; set; }

        public float LaborCost { get; set; }

        public float OverheadCost { get; set; }

        public float Volume { get; set; }

        /// <summary>
        /// A plain float with no range check.
        /// </summary>
        public float WasteFactor { get; set; }

        public float Weight { get; set; }

        public int GroupID { get; set; }

        public int ID { get; set; }

        public string Code { get; set; }

        public string ExtraField1 { get; set; }

        public string ExtraField2 { get; set; }

        public string GroupName { get; set; }

        public bool SpecialOrder { get; set; }
    }
}
