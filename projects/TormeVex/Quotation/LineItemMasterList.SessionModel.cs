using System;
using WeltaRia.WebCommon;

namespace TormeVex.Quotation
{
    public partial class LineItemMasterList : AWTSBinarySerializationArrayList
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

        /// <summary>Reads back what GetBinarySerialization wrote: the lines replace those the list held.</summary>
        public void LoadBinarySerialization(SerializationReader reader)
        {
            Clear();
            var count = reader.ReadOptimizedInt32();
            for (var i = 0; i < count; i++)
            {
                var line = new clsLineItemMaster();
                line.LoadSerialization(reader.ReadString());
                Add(line);
            }
        }
    }
}
