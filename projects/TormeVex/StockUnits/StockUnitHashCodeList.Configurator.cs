namespace TormeVex.StockUnits
{
    public partial class StockUnitHashCodeList
    {
        /// <summary>The hash codes as text, which LoadSerialization reads back.</summary>
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }
    }
}
