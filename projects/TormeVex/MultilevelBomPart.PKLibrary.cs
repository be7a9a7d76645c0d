namespace TormeVex
{
    public partial class MultilevelBomPart
    {
        /// <summary>A part of that code and quantity, special order or not (as the PK library clones a part list).</summary>
        public MultilevelBomPart(string ID, double Value, bool SpecialOrder) : this(ID, Value)
        {
            this.SpecialOrder = SpecialOrder;
        }
    }
}
