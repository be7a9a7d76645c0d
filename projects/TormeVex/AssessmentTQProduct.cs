/*
 * Holds a product's icon bytes, its enabled flag, and the IDs and names of its nomenclature, step
 * set and WS entry, with no logic of its own.
 */
namespace WeltaRia.Data
{
    /// <summary>A touch-quote or assessment product.</summary>
    public class AssessmentTQProduct
    {

        public byte[] Icon { get; set; }

        public bool Enabled { get; set; }

        public int NomenclatureID { get; set; }

        public int ProductId { get; set; }

        public int StepSetID { get; set; }

        public int WSID { get; set; }

        public string NomenclatureBackendName { get; set; }

        public string NomenclatureDisplayName { get; set; }

        public string WSDisplayName { get; set; }
    }
}
