/*
 * Holds one group's NFRC figures as floats, plus two string fields. It is marked Serializable so
 * NFRCValueList can binary-serialize it, and Create builds one from all eight values in a single
 * call.
 */
using System;
using TormeVex;

namespace WeltaRia
{
    /// <summary>An NFRC value of a group.</summary>
    [Serializable]
    public class NFRCValue2
    {

        public int GroupID { get; set; }

        public float UFactor { get; set; }

        public float CR { get; set; }

        public float SHGC { get; set; }

        public float VT { get; set; }

        public float AL { get; set; }

        public string ExtraFields { get; set; }

        public string CPD { get; set; }

        public static NFRCValue2 Create(int groupID, float uFactor, float cR, float shgc, float vt, float aL, string extraFields, string cpd)
        {
            return new NFRCValue2 { GroupID = groupID, UFactor = uFactor, CR = cR, SHGC = shgc, VT = vt, AL = aL, ExtraFields = extraFields, CPD = cpd };
        }
    }
}
