using System;
using WeltaRia.WebCommon;

namespace TormeVex.Quotation
{
    public partial class LineItemMasterList
    {
        /// <summary>The line with the ID, or null.</summary>
        public clsLineItemMaster GetLineItemMaster(Guid lineItemMasterID)
        {
            return Find(line => line.LineItemMasterID == lineItemMasterID);
        }

        /// <summary>Writes the count of lines, then each line's text.</summary>
        public void GetBinarySerialization(SerializationWriter writer)
        {
            writer.WriteOptimized(Count);
            foreach (clsLineItemMaster line in this)
                writer.Write(line.GetSerialization());
        }
    }
}
