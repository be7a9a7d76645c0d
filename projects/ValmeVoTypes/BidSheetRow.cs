using TormeVex;

namespace ValmeVoTypes
{
    /// <summary>One row of a bid sheet: a unit in one size with one answer combination, and its prices.</summary>
    public class BidSheetRow
    {
        public int BrandId { get; set; }
        public int Wsid { get; set; }
        public string UnitName { get; set; }
        public string CallWidth { get; set; }
        public string CallHeight { get; set; }
        public float FrameWidth { get; set; }
        public float FrameHeight { get; set; }
        public string CustomDimensionName { get; set; }
        public string CustomDimensionAnswer { get; set; }
        public GlobalChangeList GlobalChangeList { get; set; }
        public double DealerPrice { get; set; }
        public double ListPrice { get; set; }
        public double CustomerPrice { get; set; }
        public string Notes { get; set; }
    }
}
