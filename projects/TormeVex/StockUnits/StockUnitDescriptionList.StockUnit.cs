namespace TormeVex.StockUnits
{
    public partial class StockUnitDescriptionList
    {
        /// <summary>The component at the given line of its parent unit, or null.</summary>
        public StockUnitDescription GetByLineNumber(int LineNumber)
        {
            return Find(oDescription => oDescription.LineNumber == LineNumber);
        }
    }
}
