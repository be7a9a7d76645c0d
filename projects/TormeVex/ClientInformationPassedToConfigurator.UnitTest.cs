namespace TormeVex
{
    public partial class ClientInformationPassedToConfigurator
    {
        /// <summary>No client: an empty client, no discounts, promotions or warranties (the unit-test tools' PreloadedUserClientQuote).</summary>
        public void CreateEmptyData()
        {
            ClientInfo = new ClientInfo();
            Discounts = new DiscountInfoList();
            Promotions = new PromotionList();
            Warranties = new WarrantyList();
        }
    }
}
