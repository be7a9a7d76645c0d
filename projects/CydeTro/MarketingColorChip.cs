/*
 * Tracks a tally for one color description and product code, starting from the count given at
 * construction and growing with later additions.
 */
namespace CydeTro
{
    public class MarketingColorChip
    {
        public string Description { get; set; }
        public int Count { get; set; }
        public string ProductCode { get; set; }


        public MarketingColorChip(string _colorDescription, int _value, string _productCode)
        {
            Description = _colorDescription;
            Count = _value;
            ProductCode = _productCode;
        }

        //Add in the given number to the current version's count
        public void AddToExistingCount(int _value)
        {
            // A negative value lowers the count.
            Count += _value;
        }
    }
}
