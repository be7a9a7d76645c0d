namespace WeltaRia.BusinessLogic
{
    /// <summary>A product tree node, named by its brand and ID.</summary>
    public class TreeNodeData
    {
        public int BrandID { get; set; }
        public int ID { get; set; }
        /// <summary>What the node held: a unit (its window set) or a room (WeltaRia.Client's configurator reads it back).</summary>
        public TreeNodeDataTypes TreeNodeDataType { get; set; }
    }
}

namespace WeltaRia
{
    /// <summary>What the node last chosen in the configurator's product tree held.</summary>
    public enum TreeNodeDataTypes
    {
        Unit,
        Room
    }
}
