namespace WeltaRia.BusinessLogic
{
    /// <summary>A product tree node, named by its brand and ID.</summary>
    public class TreeNodeData
    {
        public int BrandID { get; set; }
        public int ID { get; set; }
    }
}
