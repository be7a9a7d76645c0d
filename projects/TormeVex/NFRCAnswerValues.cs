/*
 * Holds one NFRC ratings row as plain settable properties: four float ratings, six integer IDs and
 * two strings. No property checks its value or is derived from another.
 */
namespace TormeVex
{
    /// <summary>One NFRC ratings row: the values of its fields.</summary>
    public class NFRCAnswerValues
    {

        public float CR { get; set; }

        public float SHGC { get; set; }

        public float UFactor { get; set; }

        public float VT { get; set; }

        public int CPDIACodeID { get; set; }

        public int CPDManufacturerID { get; set; }

        public int CPDProductIndex { get; set; }

        public int CPDProductLineNumber { get; set; }

        public int CPDProductNumber { get; set; }

        public int GRPID { get; set; }

        public string CPD { get; set; }

        public string extraFields { get; set; }
    }
}
