/*
 * Adds to the purchase order line item a data check and plain settable state. The state covers two
 * integration flags, each with a status code and error message, plus invoicing and shipping flags,
 * rapid response settings and IDs, notes, a related order reference and dates. No member here sets
 * any other.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class clsPOLineItem
    {
        public bool HaveData()
        {
            // The result is whatever ModelData.HasData returns for this whole line item.
            return ModelData.HasData(this);
        }

        public bool IntegrationStatus1 { get; set; }
        public bool IntegrationStatus2 { get; set; }
        public bool Invoiced { get; set; }
        public float OrderQty { get; set; }
        public int OrginalTranslatedNumber { get; set; }
        public bool RapidResponse { get; set; }
        public bool RapidResponseAllowed { get; set; }
        public bool Shippable { get; set; }
        public bool Shipped { get; set; }
        public string SpecialNotes { get; set; }
        public string SpecialNotesSystem { get; set; }
        public int StatusCode1 { get; set; }
        public int StatusCode2 { get; set; }
        public Guid POLineItemID { get; set; }
        public string RelatedOrderNumber { get; set; }
        public string RelatedLineNumber { get; set; }
        public string ErrorMessage1 { get; set; }
        public string ErrorMessage2 { get; set; }
        public int RapidResponseCategoryID { get; set; }
        public int RapidResponseReasonID { get; set; }
        public int RapidResponseTypeID { get; set; }
        public string ShippingLabelNote { get; set; }
        public bool RelatedInfoFromCopy { get; set; }
        /// <summary>
        /// BookDate is a plain auto-property in the other part of this class, so nothing sets this
        /// flag when BookDate changes.
        /// </summary>
        public bool BookDateDirty { get; set; }
        public DateTime EstimatedArrivalDate { get; set; }
    }
}
