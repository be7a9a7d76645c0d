using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ClientInformationPassedToConfigurator
    {
        public ClientInfo ClientInfo { get; set; }
        public DiscountInfoList Discounts { get; set; }
        public PromotionList Promotions { get; set; }
        public WarrantyList Warranties { get; set; }
    }
}
