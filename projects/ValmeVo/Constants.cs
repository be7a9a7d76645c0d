// Written from its callers (ValmeVo's units step, which names these as TormeVex.Constants).
// TormeVex declares TormeVex.Constants as a namespace: this class in ValmeVo's own source takes the
// name here (warning CS0437). The numbers are site data, so each is a setting of the application
// configuration, with no default: one that is not set throws, naming its setting.
using System;
using ZALDETIA.ApplicationConfiguration;

namespace TormeVex
{
    public static class Constants
    {
        /// <summary>The configuration the numbers are read from; the bid sheet wizard sets it.</summary>
        public static clsApplicationConfiguration Configuration { get; set; }

        public static int EXTAPPPK_GENERICLIBRARY => Number(Configuration?.BidSheetGenericPKLibraryID, "BidSheetGenericPKLibraryID");
        public static int EXTRAFIELDCLIENTSPRICINGTEAMID => Number(Configuration?.BidSheetClientPricingTeamIDField, "BidSheetClientPricingTeamIDField");
        public static int EXTRAFIELDCLIENTSAPPLICATIONTYPE => Number(Configuration?.BidSheetClientApplicationTypeField, "BidSheetClientApplicationTypeField");
        public static int EXTRAFIELDCLIENTSACTIVEDIRECTORYSECURITYGROUP => Number(Configuration?.BidSheetClientActiveDirectorySecurityGroupField, "BidSheetClientActiveDirectorySecurityGroupField");
        public static int EXTRAFIELDCLIENTSCUSTOMERPRICINGSTRUCTURE => Number(Configuration?.BidSheetClientCustomerPricingStructureField, "BidSheetClientCustomerPricingStructureField");
        public static int EXTRAFIELDCLIENTSCUSTOMERTYPEID => Number(Configuration?.BidSheetClientCustomerTypeIDField, "BidSheetClientCustomerTypeIDField");
        public static int EXTRAFIELDCLIENTSDUNSNUMBER => Number(Configuration?.BidSheetClientDUNSNumberField, "BidSheetClientDUNSNumberField");
        public static int EXTRAFIELDCLIENTSDESIGNATION => Number(Configuration?.BidSheetClientDesignationField, "BidSheetClientDesignationField");
        public static int EXTRAFIELDCLIENTSPKTCHANNELSEGMENTEQ => Number(Configuration?.BidSheetClientPKTChannelSegmentEQField, "BidSheetClientPKTChannelSegmentEQField");

        internal static int Number(int? value, string setting)
        {
            if (value == null)
                throw new InvalidOperationException("The setting " + setting + " is not set in the application configuration.");
            return value.Value;
        }
    }
}
