namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// The settings ValmeVo's bid sheet wizard reads (written from its callers): the site's
    /// numbers its units step names as TormeVex.Constants, and the most rows a sheet may have. Each
    /// is unset (null) until the configuration gives a whole number.
    /// </summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>The generic PK library's LibraryID in the brand's CBOMPKLibrary table.</summary>
        public int? BidSheetGenericPKLibraryID { get; private set; }
        /// <summary>The client extra fields that hold each value the PK library's functions read.</summary>
        public int? BidSheetClientPricingTeamIDField { get; private set; }
        public int? BidSheetClientApplicationTypeField { get; private set; }
        public int? BidSheetClientActiveDirectorySecurityGroupField { get; private set; }
        public int? BidSheetClientCustomerPricingStructureField { get; private set; }
        public int? BidSheetClientCustomerTypeIDField { get; private set; }
        public int? BidSheetClientDUNSNumberField { get; private set; }
        public int? BidSheetClientDesignationField { get; private set; }
        public int? BidSheetClientPKTChannelSegmentEQField { get; private set; }
        public int? BidSheetMaximumConfigurationsAllowed { get; private set; }

        private void ProcessBidSheetSetting(string Name, string sValue)
        {
            int iValue;
            if (!int.TryParse(sValue, out iValue))
                return;
            switch (Name)
            {
                case "BidSheetGenericPKLibraryID": BidSheetGenericPKLibraryID = iValue; break;
                case "BidSheetClientPricingTeamIDField": BidSheetClientPricingTeamIDField = iValue; break;
                case "BidSheetClientApplicationTypeField": BidSheetClientApplicationTypeField = iValue; break;
                case "BidSheetClientActiveDirectorySecurityGroupField": BidSheetClientActiveDirectorySecurityGroupField = iValue; break;
                case "BidSheetClientCustomerPricingStructureField": BidSheetClientCustomerPricingStructureField = iValue; break;
                case "BidSheetClientCustomerTypeIDField": BidSheetClientCustomerTypeIDField = iValue; break;
                case "BidSheetClientDUNSNumberField": BidSheetClientDUNSNumberField = iValue; break;
                case "BidSheetClientDesignationField": BidSheetClientDesignationField = iValue; break;
                case "BidSheetClientPKTChannelSegmentEQField": BidSheetClientPKTChannelSegmentEQField = iValue; break;
                case "BidSheetMaximumConfigurationsAllowed": BidSheetMaximumConfigurationsAllowed = iValue; break;
            }
        }
    }
}
