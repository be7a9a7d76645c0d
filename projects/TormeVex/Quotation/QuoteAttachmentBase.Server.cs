/*
 * Adds to QuoteAttachmentBase the attachment's identifiers, type, source and access scope, file
 * name and hash, links to a report, user and line, a thumbnail and signatures.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class QuoteAttachmentBase
    {
        /// <summary>
        /// Has no initializer, so it is null until it is set.
        /// </summary>
        public List<TormeVex.SignedDocumentSignature> Signatures { get; set; }

        public QuoteAttachmentType AttachmentType { get; set; }
        public QuoteAttachmentSource AttachmentSource { get; set; }
        public QuoteAttachmentAccessScope AccessScope { get; set; }


        /// <summary>
        /// AttachmentID is a Guid and QuoteAttachmentID an int, both besides ID in the other part;
        /// nothing here keeps the three related.
        /// </summary>
        public Guid AttachmentID { get; set; }
        public Guid LineItemMasterID { get; set; }
        public string Description { get; set; }
        public DateTime AttachmentCreatedDate { get; set; }
        public string AttachmentFileName { get; set; }
        public string AttachmentHashCode { get; set; }
        public bool ShowInReports { get; set; }
        public Guid LineID { get; set; }
        public int AttachmentNumber { get; set; }
        public byte[] Thumbnail { get; set; }
        public Guid UserID { get; set; }
        public Guid ReportID { get; set; }
        public int QuoteAttachmentID { get; set; }
        public bool DataLoaded { get; set; }
    }
}
