/*
 * Holds four independent, publicly settable switches, each false until set, one per kind of data
 * kept in step with the ERP.
 */
using System.Collections.Generic;
using System;
namespace ZALDETIA.ApplicationConfiguration
{
    public partial class DataSyncConfiguration
    {
        public bool SyncClientDataToERP { get; set; }
        public bool SyncDiscountsAndChargesDataToERP { get; set; }
        public bool SyncQuoteHeaderFieldDataToERP { get; set; }
        public bool SyncUserMasterDataToERP { get; set; }



    }
}
