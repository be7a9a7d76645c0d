/*
 * Holds the line item master a set of global changes runs on, the flags for the run, and the
 * results and messages that come back. The XML round trip lets ApplyGlobalChanges(ref String)
 * carry the object as one string, which the string constructor reads back in.
 */
using TormeVex;
using TormeVex.Quotation;

namespace WeltaRia
{
    /// <summary>Global changes applied to a line item master, and their results.</summary>
    public partial class GlobalChangesParameters
    {
        public clsLineItemMaster LIM { get; set; }
        public bool IsProductChange { get; set; }
        public bool ForAssessment { get; set; }
        public bool DoUpdateLinesLogic { get; set; }
        public bool MadeAnyChanges { get; set; }
        public bool WasSuccessful { get; set; }
        public GlobalChangesResultInfoList Results { get; set; }
        public string PKUpdateMessages { get; set; }

        public string GetSerialization()
        {
            return TormeVex.ConfiguratorParameterSerialization.ToXml(this);
        }

        public void LoadSerialization(string serialization)
        {
            TormeVex.ConfiguratorParameterSerialization.FromXml(this, serialization);
        }
    }
}
