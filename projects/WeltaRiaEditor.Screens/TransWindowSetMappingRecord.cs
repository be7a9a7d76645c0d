/*
 * Holds one mapping from a source window set to a target brand and a target window set, all as
 * integer IDs set once by the constructor and changeable through the properties. IsFullyPopulated
 * checks that no ID is negative, and SameData compares all three IDs with another record.
 */
namespace WeltaRiaEditor
{
    public class TransWindowSetMappingRecord
    {
        public int SourceWindowsetID { get; set; }
        public int TargetBrandID { get; set; }
        public int TargetWindowsetID { get; set; }

        public TransWindowSetMappingRecord(int SourceWSID, int TargBrandID, int TargWSID)
        {
            SourceWindowsetID = SourceWSID;
            TargetBrandID = TargBrandID;
            TargetWindowsetID = TargWSID;
        }

        /// <summary>
        /// Determine whether this record is fully populated
        /// </summary>
        /// <returns>false if any value is negative</returns>
        public bool IsFullyPopulated()
        {
            // Zero counts as populated; only a negative ID makes this false.
            bool bGood = true;
            if (TargetWindowsetID < 0)
                bGood = false;
            else if (TargetBrandID < 0)
                bGood = false;
            else if (SourceWindowsetID < 0)
                bGood = false;

            return bGood;
        }

        /// <summary>
        /// Compares the data for equality with another record.
        /// </summary>
        /// <param name="RecordToCompare"></param>
        /// <returns></returns>
        public bool SameData(TransWindowSetMappingRecord RecordToCompare)
        {
            // All three IDs must match; the argument must not be null, since its properties are
            // read directly.
            bool bSame = true;
            if (SourceWindowsetID != RecordToCompare.SourceWindowsetID)
            {
                bSame = false;
            }
            if (TargetBrandID != RecordToCompare.TargetBrandID)
            {
                bSame = false;
            }
            if (TargetWindowsetID != RecordToCompare.TargetWindowsetID)
            {
                bSame = false;
            }
            return bSame;
        }
    }
}
