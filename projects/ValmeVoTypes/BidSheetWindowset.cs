namespace ValmeVoTypes
{
    /// <summary>A windowset (unit) of a brand that the bid sheet may price.</summary>
    public class BidSheetWindowset : ASelectableItem
    {
        public int WSID { get; set; }
        public string Name { get; set; }
        public int BrandID { get; set; }
    }
}
