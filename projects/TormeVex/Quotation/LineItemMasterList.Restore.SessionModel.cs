using WeltaRia.WebCommon;

namespace TormeVex.Quotation
{
    public partial class LineItemMasterList : AWTSBinarySerializationArrayList
    {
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
