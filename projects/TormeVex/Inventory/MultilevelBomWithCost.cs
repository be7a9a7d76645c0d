namespace TormeVex.Inventory
{
    /// <summary>An assembly of a flattened bill, with the cost worked out for it.</summary>
    public class MultilevelBomWithCost
    {
        public MultilevelBomWithCost(MultilevelBom Bom)
        {
            this.Bom = Bom;
        }

        public MultilevelBom Bom { get; private set; }
    }
}
