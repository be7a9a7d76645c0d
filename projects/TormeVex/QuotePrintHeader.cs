/*
 * A print header for quotes: display name, formatted address text and logo bytes, with a default
 * flag and the users it is assigned to.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuotePrintHeader
    {
        public List<System.Guid> RelatedUsers { get; set; }
        /// <summary>
        /// Action marks the header as Added, Deleted or Modified. RelatedUsers has no initializer,
        /// so it starts null.
        /// </summary>
        public QuotePrintHeaderAction Action { get; set; }

        public Guid QuotePrintHeaderID { get; set; }
        public string RealName { get; set; }
        public string FormattedAddressInfomation { get; set; }
        public byte[] Logo { get; set; }
        public bool Default { get; set; }
        public int AssignedBy { get; set; }
        public Guid UserID { get; set; }
        public Guid AssignedUserID { get; set; }
        public string LogoID { get; set; }

    }
}
